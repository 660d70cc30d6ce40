' Holds one sales-and-purchase record as strings, filled from a database row and written out as
' request XML. SetDataFromDB copies each column into the matching field, turning database nulls
' into empty strings and a null SeqNum into -1. BuildXml_AddRq and BuildXml_ModRq write the same
' fields into the shared gXmlBuilder, under the TableNameQB aggregate or SalesAndPurchaseMod,
' adding only this nested aggregate so any enclosing request elements are up to the caller. Empty
' fields are left out, and all three methods log and record errors instead of throwing.
Imports SDKDB10
Public Class SalesAndPurchaseRet
	''' <summary>
	''' Used as the aggregate name that BuildXml_AddRq opens and closes.
	''' </summary>
	Public Const TableNameQB = "SalesAndPurchase"
	Public Const TableNameDB = "salesandpurchaseret"
	'Sales And Purchase Properties
	Public SalesDesc As String = ""
	''' <summary>
	''' Prices are kept as text; an empty string means not set, and any other value must parse as a
	''' Decimal when the XML is built.
	''' </summary>
	Public SalesPrice As String = ""
	Public IncomeAccountRef_ListID As String = ""
	Public IncomeAccountRef_FullName As String = ""
	Public PurchaseDesc As String = ""
	Public PurchaseCost As String = ""
	Public PurchaseTaxCodeRef_ListID As String = ""
	Public PurchaseTaxCodeRef_FullName As String = ""
	Public ExpenseAccountRef_ListID As String = ""
	Public ExpenseAccountRef_FullName As String = ""
	Public PrefVendorRef_ListID As String = ""
	Public PrefVendorRef_FullName As String = ""
	''' <summary>
	''' Read from the row along with the item fields; SeqNum stays at -1 on a fresh object when the
	''' column is null.
	''' </summary>
	Public PARENT_IDKEY As String = ""
	Public SeqNum As Integer = -1
	''' <summary>
	''' The row is read by column name, so a missing column throws; the outer catch then stops
	''' reading, and every field after that column keeps its previous value.
	''' </summary>
	Public Sub SetDataFromDB(ByRef dr As Object)
		Try
			'sales
			If IsDBNull(dr("SalesDesc")) Then
				SalesDesc = ""
			Else
				SalesDesc = dr("SalesDesc")
			End If
			If IsDBNull(dr("SalesPrice")) Then
				SalesPrice = ""
			Else
				SalesPrice = dr("SalesPrice")
			End If
			If IsDBNull(dr("IncomeAccountRef_ListID")) Then
				IncomeAccountRef_ListID = ""
			Else
				IncomeAccountRef_ListID = dr("IncomeAccountRef_ListID")
			End If
			If IsDBNull(dr("IncomeAccountRef_FullName")) Then
				IncomeAccountRef_FullName = ""
			Else
				IncomeAccountRef_FullName = dr("IncomeAccountRef_FullName")
			End If
			'purchase
			If IsDBNull(dr("PurchaseDesc")) Then
				PurchaseDesc = ""
			Else
				PurchaseDesc = dr("PurchaseDesc")
			End If
			If IsDBNull(dr("PurchaseCost")) Then
				PurchaseCost = ""
			Else
				PurchaseCost = dr("PurchaseCost")
			End If
			If IsDBNull(dr("PurchaseTaxCodeRef_ListID")) Then
				PurchaseTaxCodeRef_ListID = ""
			Else
				PurchaseTaxCodeRef_ListID = dr("PurchaseTaxCodeRef_ListID")
			End If
			If IsDBNull(dr("PurchaseTaxCodeRef_FullName")) Then
				PurchaseTaxCodeRef_FullName = ""
			Else
				PurchaseTaxCodeRef_FullName = dr("PurchaseTaxCodeRef_FullName")
			End If
			If IsDBNull(dr("ExpenseAccountRef_ListID")) Then
				ExpenseAccountRef_ListID = ""
			Else
				ExpenseAccountRef_ListID = dr("ExpenseAccountRef_ListID")
			End If
			If IsDBNull(dr("ExpenseAccountRef_FullName")) Then
				ExpenseAccountRef_FullName = ""
			Else
				ExpenseAccountRef_FullName = dr("ExpenseAccountRef_FullName")
			End If
			If IsDBNull(dr("PrefVendorRef_ListID")) Then
				PrefVendorRef_ListID = ""
			Else
				PrefVendorRef_ListID = dr("PrefVendorRef_ListID")
			End If
			If IsDBNull(dr("PrefVendorRef_FullName")) Then
				PrefVendorRef_FullName = ""
			Else
				PrefVendorRef_FullName = dr("PrefVendorRef_FullName")
			End If

			'Collection Properties
			If IsDBNull(dr("PARENT_IDKEY")) Then
				PARENT_IDKEY = ""
			Else
				PARENT_IDKEY = dr("PARENT_IDKEY")
			End If
			' SeqNum has its own Try so that a bad value is only logged and does not reach
			' NewError. For example, "abc" throws a FormatException here and SeqNum keeps its
			' previous value, which is -1 on a fresh object.
			Try
				If IsDBNull(dr("SeqNum")) Then
					SeqNum = -1
				Else
					SeqNum = Integer.Parse(dr("SeqNum"))
				End If
			Catch ex As Exception
				glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
			End Try

		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesAndPurchaseRet", gMyName, False)
			NewError("SalesAndPurchaseRet", "SetDataFromDB", ex.Message, "")
		End Try
	End Sub
	''' <summary>
	''' Builds the add form of the aggregate from whichever fields are non-empty, in the fixed order
	''' sales, income account, purchase, tax code, expense account, preferred vendor.
	''' </summary>
	Public Sub BuildXml_AddRq()
		Try
			With gXmlBuilder
				.OpenAggregateOnly(TableNameQB, "", "", "")
				If SalesDesc <> "" Then .CreateElement("SalesDesc", SalesDesc)
				' A value such as "12.50" is parsed to a Decimal and then formatted by
				' QBFormatPrice; a non-numeric value throws into the catch below.
				If SalesPrice <> "" Then .CreateElement("SalesPrice", .QBFormatPrice(Decimal.Parse(SalesPrice)))
				' A reference aggregate is written when either its ListID or its FullName is set.
				' If both are set, only ListID is written: ListID "80000001" with FullName "Sales"
				' gives just the ListID element.
				If IncomeAccountRef_ListID <> "" Or IncomeAccountRef_FullName <> "" Then
					.OpenAggregateOnly("IncomeAccountRef", "", "", "")
					If IncomeAccountRef_ListID <> "" Then .CreateElement("ListID", IncomeAccountRef_ListID)
					If IncomeAccountRef_FullName <> "" And IncomeAccountRef_ListID = "" Then .CreateElement("FullName", IncomeAccountRef_FullName)
					.EndAggregate("IncomeAccountRef")
				End If
				If PurchaseDesc <> "" Then .CreateElement("PurchaseDesc", PurchaseDesc)
				If PurchaseCost <> "" Then .CreateElement("PurchaseCost", .QBFormatPrice(Decimal.Parse(PurchaseCost)))
				' The purchase tax code reference is written only when one of the gQBAU, gQBCA or
				' gQBUK flags is on; otherwise its fields are ignored even if filled.
				If gQBAU Or gQBCA Or gQBUK Then
					If PurchaseTaxCodeRef_ListID <> "" Or PurchaseTaxCodeRef_FullName <> "" Then
						.OpenAggregateOnly("PurchaseTaxCodeRef", "", "", "")
						If PurchaseTaxCodeRef_ListID <> "" Then .CreateElement("ListID", PurchaseTaxCodeRef_ListID)
						If PurchaseTaxCodeRef_FullName <> "" And PurchaseTaxCodeRef_ListID = "" Then .CreateElement("FullName", PurchaseTaxCodeRef_FullName)
						.EndAggregate("PurchaseTaxCodeRef")
					End If
				End If
				If ExpenseAccountRef_ListID <> "" Or ExpenseAccountRef_FullName <> "" Then
					.OpenAggregateOnly("ExpenseAccountRef", "", "", "")
					If ExpenseAccountRef_ListID <> "" Then .CreateElement("ListID", ExpenseAccountRef_ListID)
					If ExpenseAccountRef_FullName <> "" And ExpenseAccountRef_ListID = "" Then .CreateElement("FullName", ExpenseAccountRef_FullName)
					.EndAggregate("ExpenseAccountRef")
				End If
				If PrefVendorRef_ListID <> "" Or PrefVendorRef_FullName <> "" Then
					.OpenAggregateOnly("PrefVendorRef", "", "", "")
					If PrefVendorRef_ListID <> "" Then .CreateElement("ListID", PrefVendorRef_ListID)
					If PrefVendorRef_FullName <> "" And PrefVendorRef_ListID = "" Then .CreateElement("FullName", PrefVendorRef_FullName)
					.EndAggregate("PrefVendorRef")
				End If
				' Closes the aggregate opened at the top, so the caller gets one balanced element.
				.EndAggregate(TableNameQB)
			End With
		Catch ex As Exception
			' The error is logged and passed to NewError without rethrowing, so the caller carries
			' on after a failed build.
			glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesAndPurchaseRet", gMyName, False)
			NewError("SalesAndPurchaseRet", "BuildXmlAddRq", ex.Message, "")
		End Try
	End Sub
	''' <summary>
	''' Writes the same fields as BuildXml_AddRq in the same order, under SalesAndPurchaseMod
	''' instead of TableNameQB. Because empty fields are skipped, a modify request built here cannot
	''' send an empty value to blank a field.
	''' </summary>
	Public Sub BuildXml_ModRq()
		Try
			With gXmlBuilder
				.OpenAggregateOnly("SalesAndPurchaseMod", "", "", "")
				If SalesDesc <> "" Then .CreateElement("SalesDesc", SalesDesc)
				If SalesPrice <> "" Then .CreateElement("SalesPrice", .QBFormatPrice(Decimal.Parse(SalesPrice)))
				If IncomeAccountRef_ListID <> "" Or IncomeAccountRef_FullName <> "" Then
					.OpenAggregateOnly("IncomeAccountRef", "", "", "")
					If IncomeAccountRef_ListID <> "" Then .CreateElement("ListID", IncomeAccountRef_ListID)
					If IncomeAccountRef_FullName <> "" And IncomeAccountRef_ListID = "" Then .CreateElement("FullName", IncomeAccountRef_FullName)
					.EndAggregate("IncomeAccountRef")
				End If
				If PurchaseDesc <> "" Then .CreateElement("PurchaseDesc", PurchaseDesc)
				If PurchaseCost <> "" Then .CreateElement("PurchaseCost", .QBFormatPrice(Decimal.Parse(PurchaseCost)))
				If gQBAU Or gQBCA Or gQBUK Then
					If PurchaseTaxCodeRef_ListID <> "" Or PurchaseTaxCodeRef_FullName <> "" Then
						.OpenAggregateOnly("PurchaseTaxCodeRef", "", "", "")
						If PurchaseTaxCodeRef_ListID <> "" Then .CreateElement("ListID", PurchaseTaxCodeRef_ListID)
						If PurchaseTaxCodeRef_FullName <> "" And PurchaseTaxCodeRef_ListID = "" Then .CreateElement("FullName", PurchaseTaxCodeRef_FullName)
						.EndAggregate("PurchaseTaxCodeRef")
					End If
				End If
				If ExpenseAccountRef_ListID <> "" Or ExpenseAccountRef_FullName <> "" Then
					.OpenAggregateOnly("ExpenseAccountRef", "", "", "")
					If ExpenseAccountRef_ListID <> "" Then .CreateElement("ListID", ExpenseAccountRef_ListID)
					If ExpenseAccountRef_FullName <> "" And ExpenseAccountRef_ListID = "" Then .CreateElement("FullName", ExpenseAccountRef_FullName)
					.EndAggregate("ExpenseAccountRef")
				End If
				If PrefVendorRef_ListID <> "" Or PrefVendorRef_FullName <> "" Then
					.OpenAggregateOnly("PrefVendorRef", "", "", "")
					If PrefVendorRef_ListID <> "" Then .CreateElement("ListID", PrefVendorRef_ListID)
					If PrefVendorRef_FullName <> "" And PrefVendorRef_ListID = "" Then .CreateElement("FullName", PrefVendorRef_FullName)
					.EndAggregate("PrefVendorRef")
				End If
				' Must match the name opened at the start of this method, not TableNameQB.
				.EndAggregate("SalesAndPurchaseMod")
			End With
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesAndPurchaseRet", gMyName, False)
			NewError("SalesAndPurchaseRet", "BuildXml_ModRq", ex.Message, "")
		End Try
	End Sub
End Class
