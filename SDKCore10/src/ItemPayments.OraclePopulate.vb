' Writes a list of ItemPayment records into an Oracle database in two passes over the same list.
' The first pass runs a COUNT on ListID for each record and then sends either an UPDATE or an
' INSERT to itempayment. Both statements are built column by column, and an optional column is
' sent only when its value is non-empty. The second pass removes each ListID from the items table
' through DeleteListRecordFromDB and inserts a short summary row there. Both passes share the
' class-level oConnOracle connection and commandOracle command, report progress through
' StatusEvent, and stop as soon as gCancel is set.
Imports System.Data.OleDb
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb.OleDbException
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports System.Data.Odbc

Partial Public Class ItemPayments
#Region "Class Instance Information"

#End Region

#Region "Constructor"

#End Region

#Region "Properties"

#End Region

#Region "Methods"

#End Region

#Region "SQL Functions"
	''' <summary>
	''' Runs the upsert pass over the whole list first, then the items pass over the same list.
	''' Because of this order, a cancel during the first pass leaves the items table untouched for
	''' every record. oConnOracle must already be open, since OracleCommand executes only on an open
	''' connection.
	''' </summary>
	Private Sub OraclePopulate(_itemPaymentList As List(Of ItemPayment))
		Dim SqlCount As String = ""
		Dim Sql As String = ""
		Dim Sql1 As String = ""
		Dim Sql2 As String = ""

		' Declared once, outside the loop, and starts at 0. When the count step below is skipped,
		' the branch follows whatever value qty last held, so the first record then goes to the
		' INSERT branch.
		Dim qty As Object = 0

		For Each _ItemPayment In _itemPaymentList
			Try
				' Cancellation is checked before any SQL is built for a record, so a record is
				' either fully sent or not touched at all. Exit Sub also skips the items pass
				' below.
				If gCancel = True Then
					RaiseEvent CancelEvent()
					Exit Sub
				End If

				Sql = ""
				RaiseEvent StatusEvent("Sending to database: ItemPayment")

				'If the .ini file allows updating, then update else delete/insert
				If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
					' The result is a plain row count for this ListID. Any value above zero sends
					' the record down the UPDATE path.
					SqlCount = "SELECT COUNT(*) FROM itempayment WHERE ListID = :ListID"
					commandOracle = New OracleCommand(SqlCount, oConnOracle)
					commandOracle.Parameters.Add(New OracleParameter("ListID", _ItemPayment.ListID))
					' ExecuteScalar returns an Object, and the later comparison qty > 0 is
					' resolved at run time against that boxed count.
					qty = commandOracle.ExecuteScalar()
					commandOracle.Dispose()
				End If

				If qty > 0 Then
					'Update the database record
					Sql = "UPDATE itempayment Set "
					' OracleCommand binds parameters by position by default, not by name.
					' Parameters must therefore be added in the same order as their placeholders
					' appear in Sql. Each field below appends its parameter and its SQL fragment
					' together, and ListID is added last to match the trailing WHERE.
					commandOracle = New OracleCommand
					With commandOracle
						.Parameters.Clear()

						' TimeCreated opens the SET list without a comma, and every later field
						' brings its own leading comma. Without TimeCreated that comma is removed
						' before the WHERE is added.
						If _ItemPayment.TimeCreated <> "" Then
							' The stored text is converted to a DateTime so the column receives a
							' date value, not a string. Text that cannot be converted throws, and
							' the Catch then skips this record.
							.Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_ItemPayment.TimeCreated)))
							Sql &= "TimeCreated=:TimeCreated"
						End If

						If _ItemPayment.TimeModified <> "" Then
							.Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_ItemPayment.TimeModified)))
							Sql &= ",TimeModified=:TimeModified"
						End If

						If _ItemPayment.EditSequence <> "" Then
							.Parameters.Add(New OracleParameter("EditSequence", _ItemPayment.EditSequence))
							Sql &= ",EditSequence=:EditSequence"
						End If

						If _ItemPayment.Name <> "" Then
							.Parameters.Add(New OracleParameter("Name", _ItemPayment.Name))
							Sql &= ",Name=:Name"
						End If

						If _ItemPayment.BarCodeValue <> "" Then
							.Parameters.Add(New OracleParameter("BarCodeValue", _ItemPayment.BarCodeValue))
							Sql &= ",BarCodeValue=:BarCodeValue"
						End If

						If _ItemPayment.IsActive <> "" Then
							.Parameters.Add(New OracleParameter("IsActive", _ItemPayment.IsActive))
							Sql &= ",IsActive=:IsActive"
						End If

						If _ItemPayment.ClassRef_ListID <> "" Then
							.Parameters.Add(New OracleParameter("ClassRef_ListID", _ItemPayment.ClassRef_ListID))
							Sql &= ",ClassRef_ListID=:ClassRef_ListID"
						End If

						If _ItemPayment.ClassRef_FullName <> "" Then
							.Parameters.Add(New OracleParameter("ClassRef_FullName", _ItemPayment.ClassRef_FullName))
							Sql &= ",ClassRef_FullName=:ClassRef_FullName"
						End If

						If _ItemPayment.ItemDesc <> "" Then
							.Parameters.Add(New OracleParameter("ItemDesc", _ItemPayment.ItemDesc))
							Sql &= ",ItemDesc=:ItemDesc"
						End If

						If _ItemPayment.DepositToAccountRef_ListID <> "" Then
							.Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", _ItemPayment.DepositToAccountRef_ListID))
							Sql &= ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
						End If

						If _ItemPayment.DepositToAccountRef_FullName <> "" Then
							.Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", _ItemPayment.DepositToAccountRef_FullName))
							Sql &= ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"
						End If

						If _ItemPayment.PaymentMethodRef_ListID <> "" Then
							.Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", _ItemPayment.PaymentMethodRef_ListID))
							Sql &= ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
						End If

						If _ItemPayment.PaymentMethodRef_FullName <> "" Then
							.Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", _ItemPayment.PaymentMethodRef_FullName))
							Sql &= ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
						End If

						If _ItemPayment.ExternalGUID <> "" Then
							.Parameters.Add(New OracleParameter("ExternalGUID", _ItemPayment.ExternalGUID))
							Sql &= ",ExternalGUID=:ExternalGUID"
						End If

						If _ItemPayment.CustomField1 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField1", _ItemPayment.CustomField1))
							Sql &= ",CustomField1=:CustomField1"
						End If

						If _ItemPayment.CustomField2 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField2", _ItemPayment.CustomField2))
							Sql &= ",CustomField2=:CustomField2"
						End If

						If _ItemPayment.CustomField3 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField3", _ItemPayment.CustomField3))
							Sql &= ",CustomField3=:CustomField3"
						End If

						If _ItemPayment.CustomField4 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField4", _ItemPayment.CustomField4))
							Sql &= ",CustomField4=:CustomField4"
						End If

						If _ItemPayment.CustomField5 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField5", _ItemPayment.CustomField5))
							Sql &= ",CustomField5=:CustomField5"
						End If

						If _ItemPayment.CustomField6 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField6", _ItemPayment.CustomField6))
							Sql &= ",CustomField6=:CustomField6"
						End If

						If _ItemPayment.CustomField7 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField7", _ItemPayment.CustomField7))
							Sql &= ",CustomField7=:CustomField7"
						End If

						If _ItemPayment.CustomField8 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField8", _ItemPayment.CustomField8))
							Sql &= ",CustomField8=:CustomField8"
						End If

						If _ItemPayment.CustomField9 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField9", _ItemPayment.CustomField9))
							Sql &= ",CustomField9=:CustomField9"
						End If

						If _ItemPayment.CustomField10 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField10", _ItemPayment.CustomField10))
							Sql &= ",CustomField10=:CustomField10"
						End If

						If _ItemPayment.CustomField11 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField11", _ItemPayment.CustomField11))
							Sql &= ",CustomField11=:CustomField11"
						End If

						If _ItemPayment.CustomField12 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField12", _ItemPayment.CustomField12))
							Sql &= ",CustomField12=:CustomField12"
						End If

						If _ItemPayment.CustomField13 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField13", _ItemPayment.CustomField13))
							Sql &= ",CustomField13=:CustomField13"
						End If

						If _ItemPayment.CustomField14 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField14", _ItemPayment.CustomField14))
							Sql &= ",CustomField14=:CustomField14"
						End If

						If _ItemPayment.CustomField15 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField15", _ItemPayment.CustomField15))
							Sql &= ",CustomField15=:CustomField15"
						End If

						If _ItemPayment.UserData <> "" Then
							.Parameters.Add(New OracleParameter("UserData", _ItemPayment.UserData))
							Sql &= ",UserData=:UserData"
						End If

						'set lsdata as QBAdded if time created = time modified 
						If gSetLSDataQBAddedQBUpdated = True Then
							' Both timestamps must parse whenever this flag is on, otherwise the
							' exception lands in the Catch. Equal times mark the row QBAdded and a
							' later TimeModified marks it QBUpdated. If TimeModified is earlier
							' than TimeCreated, LSData is left out of the statement.
							If Date.Compare(DateTime.Parse(_ItemPayment.TimeCreated), DateTime.Parse(_ItemPayment.TimeModified)) = 0 Then
								.Parameters.Add(New OracleParameter("LSData", "QBAdded"))
								Sql &= ",LSData=:LSData"
							ElseIf Date.Compare(DateTime.Parse(_ItemPayment.TimeCreated), DateTime.Parse(_ItemPayment.TimeModified)) < 0 Then
								.Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
								Sql &= ",LSData=:LSData"
							End If
						End If

						' Example: with only TimeModified and Name set, Sql reads "UPDATE
						' itempayment Set ,TimeModified=:TimeModified,Name=:Name". After this line
						' it reads "UPDATE itempayment Set TimeModified=:TimeModified,Name=:Name".
						Sql = Sql.Replace("UPDATE itempayment Set ,", "UPDATE itempayment Set ")
						' The WHERE clause and its ListID parameter are both appended after every
						' SET parameter, which keeps positional binding aligned.
						If _ItemPayment.ListID <> "" Then
							.Parameters.Add(New OracleParameter("ListID", _ItemPayment.ListID))
							Sql &= " WHERE ListID=:ListID"
						End If

						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = Sql
					End With

					' The update counter below moves only after the statement returns without
					' throwing, whatever number of rows it touched.
					commandOracle.ExecuteNonQuery()
					commandOracle.Dispose()

					GlobalVariable.gRowsUpdated += 1
				Else
					Sql1 = ""
					Sql2 = ""
					' Sql1 collects the column names and Sql2 the matching placeholders. Each
					' field appends to both in the same step, so the two lists stay the same
					' length and in the same order as the parameters.
					Sql = "INSERT INTO itempayment ( "
					commandOracle = New OracleCommand
					With commandOracle
						.Parameters.Clear()

						' ListID opens both lists without a leading comma, and every later column
						' brings its own comma.
						If _ItemPayment.ListID <> "" Then
							.Parameters.Add(New OracleParameter("ListID", _ItemPayment.ListID))
							Sql1 &= "ListID"
							Sql2 &= ":ListID"
						End If

						If _ItemPayment.TimeCreated <> "" Then
							.Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_ItemPayment.TimeCreated)))
							Sql1 &= ",TimeCreated"
							Sql2 &= ",:TimeCreated"
						End If

						If _ItemPayment.TimeModified <> "" Then
							.Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_ItemPayment.TimeModified)))
							Sql1 &= ",TimeModified"
							Sql2 &= ",:TimeModified"
						End If

						If _ItemPayment.EditSequence <> "" Then
							.Parameters.Add(New OracleParameter("EditSequence", _ItemPayment.EditSequence))
							Sql1 &= ",EditSequence"
							Sql2 &= ",:EditSequence"
						End If

						If _ItemPayment.Name <> "" Then
							.Parameters.Add(New OracleParameter("Name", _ItemPayment.Name))
							Sql1 &= ",Name"
							Sql2 &= ",:Name"
						End If

						If _ItemPayment.BarCodeValue <> "" Then
							.Parameters.Add(New OracleParameter("BarCodeValue", _ItemPayment.BarCodeValue))
							Sql1 &= ",BarCodeValue"
							Sql2 &= ",:BarCodeValue"
						End If

						If _ItemPayment.IsActive <> "" Then
							.Parameters.Add(New OracleParameter("IsActive", _ItemPayment.IsActive))
							Sql1 &= ",IsActive"
							Sql2 &= ",:IsActive"
						End If

						If _ItemPayment.ClassRef_ListID <> "" Then
							.Parameters.Add(New OracleParameter("ClassRef_ListID", _ItemPayment.ClassRef_ListID))
							Sql1 &= ",ClassRef_ListID"
							Sql2 &= ",:ClassRef_ListID"
						End If

						If _ItemPayment.ClassRef_FullName <> "" Then
							.Parameters.Add(New OracleParameter("ClassRef_FullName", _ItemPayment.ClassRef_FullName))
							Sql1 &= ",ClassRef_FullName"
							Sql2 &= ",:ClassRef_FullName"
						End If

						If _ItemPayment.ItemDesc <> "" Then
							.Parameters.Add(New OracleParameter("ItemDesc", _ItemPayment.ItemDesc))
							Sql1 &= ",ItemDesc"
							Sql2 &= ",:ItemDesc"
						End If

						If _ItemPayment.DepositToAccountRef_ListID <> "" Then
							.Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", _ItemPayment.DepositToAccountRef_ListID))
							Sql1 &= ",DepositToAccountRef_ListID"
							Sql2 &= ",:DepositToAccountRef_ListID"
						End If

						If _ItemPayment.DepositToAccountRef_FullName <> "" Then
							.Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", _ItemPayment.DepositToAccountRef_FullName))
							Sql1 &= ",DepositToAccountRef_FullName"
							Sql2 &= ",:DepositToAccountRef_FullName"
						End If

						If _ItemPayment.PaymentMethodRef_ListID <> "" Then
							.Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", _ItemPayment.PaymentMethodRef_ListID))
							Sql1 &= ",PaymentMethodRef_ListID"
							Sql2 &= ",:PaymentMethodRef_ListID"
						End If

						If _ItemPayment.PaymentMethodRef_FullName <> "" Then
							.Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", _ItemPayment.PaymentMethodRef_FullName))
							Sql1 &= ",PaymentMethodRef_FullName"
							Sql2 &= ",:PaymentMethodRef_FullName"
						End If

						If _ItemPayment.ExternalGUID <> "" Then
							.Parameters.Add(New OracleParameter("ExternalGUID", _ItemPayment.ExternalGUID))
							Sql1 &= ",ExternalGUID"
							Sql2 &= ",:ExternalGUID"
						End If

						' Unlike the earlier columns, all fifteen custom fields are always listed.
						' An empty value is sent as DBNull, so the INSERT writes NULL to those
						' columns instead of leaving them out.
						If _ItemPayment.CustomField1 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField1", _ItemPayment.CustomField1))
						Else
							.Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
						End If
						Sql1 &= ",CustomField1"
						Sql2 &= ",:CustomField1"

						If _ItemPayment.CustomField2 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField2", _ItemPayment.CustomField2))
						Else
							.Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
						End If
						Sql1 &= ",CustomField2"
						Sql2 &= ",:CustomField2"

						If _ItemPayment.CustomField3 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField3", _ItemPayment.CustomField3))
						Else
							.Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
						End If
						Sql1 &= ",CustomField3"
						Sql2 &= ",:CustomField3"

						If _ItemPayment.CustomField4 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField4", _ItemPayment.CustomField4))
						Else
							.Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
						End If
						Sql1 &= ",CustomField4"
						Sql2 &= ",:CustomField4"

						If _ItemPayment.CustomField5 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField5", _ItemPayment.CustomField5))
						Else
							.Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
						End If
						Sql1 &= ",CustomField5"
						Sql2 &= ",:CustomField5"

						If _ItemPayment.CustomField6 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField6", _ItemPayment.CustomField6))
						Else
							.Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
						End If
						Sql1 &= ",CustomField6"
						Sql2 &= ",:CustomField6"

						If _ItemPayment.CustomField7 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField7", _ItemPayment.CustomField7))
						Else
							.Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
						End If
						Sql1 &= ",CustomField7"
						Sql2 &= ",:CustomField7"

						If _ItemPayment.CustomField8 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField8", _ItemPayment.CustomField8))
						Else
							.Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
						End If
						Sql1 &= ",CustomField8"
						Sql2 &= ",:CustomField8"

						If _ItemPayment.CustomField9 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField9", _ItemPayment.CustomField9))
						Else
							.Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
						End If
						Sql1 &= ",CustomField9"
						Sql2 &= ",:CustomField9"

						If _ItemPayment.CustomField10 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField10", _ItemPayment.CustomField10))
						Else
							.Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
						End If
						Sql1 &= ",CustomField10"
						Sql2 &= ",:CustomField10"

						If _ItemPayment.CustomField11 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField11", _ItemPayment.CustomField11))
						Else
							.Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
						End If
						Sql1 &= ",CustomField11"
						Sql2 &= ",:CustomField11"

						If _ItemPayment.CustomField12 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField12", _ItemPayment.CustomField12))
						Else
							.Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
						End If
						Sql1 &= ",CustomField12"
						Sql2 &= ",:CustomField12"

						If _ItemPayment.CustomField13 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField13", _ItemPayment.CustomField13))
						Else
							.Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
						End If
						Sql1 &= ",CustomField13"
						Sql2 &= ",:CustomField13"

						If _ItemPayment.CustomField14 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField14", _ItemPayment.CustomField14))
						Else
							.Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
						End If
						Sql1 &= ",CustomField14"
						Sql2 &= ",:CustomField14"

						If _ItemPayment.CustomField15 <> "" Then
							.Parameters.Add(New OracleParameter("CustomField15", _ItemPayment.CustomField15))
						Else
							.Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
						End If
						Sql1 &= ",CustomField15"
						Sql2 &= ",:CustomField15"

						' UserData is treated like the earlier fields: when it is empty, both the
						' column and its parameter are left out, and the column gets whatever the
						' table supplies for an omitted value.
						If _ItemPayment.UserData <> "" Then
							.Parameters.Add(New OracleParameter("UserData", _ItemPayment.UserData))
							Sql1 &= ",UserData"
							Sql2 &= ",:UserData"
						End If

						'set lsdata as QBAdded if time created = time modified 
						If gSetLSDataQBAddedQBUpdated = True Then
							If Date.Compare(DateTime.Parse(_ItemPayment.TimeCreated), DateTime.Parse(_ItemPayment.TimeModified)) = 0 Then
								.Parameters.Add(New OracleParameter("LSData", "QBAdded"))
								Sql1 &= ",LSData"
								Sql2 &= ",:LSData"
							ElseIf Date.Compare(DateTime.Parse(_ItemPayment.TimeCreated), DateTime.Parse(_ItemPayment.TimeModified)) < 0 Then
								.Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
								Sql1 &= ",LSData"
								Sql2 &= ",:LSData"
							End If
						End If


						' Example: a record with only ListID and Name gives "INSERT INTO
						' itempayment ( ListID,Name,CustomField1,...,CustomField15 ) VALUES (
						' :ListID,:Name,:CustomField1,...,:CustomField15 )".
						Sql &= Sql1 & " ) VALUES ( " & Sql2 & " )"
						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = Sql
					End With

					commandOracle.ExecuteNonQuery()
					commandOracle.Dispose()

					' Counted only after a successful insert. A failed statement goes to the Catch
					' before this line is reached.
					GlobalVariable.gRowsAdded += 1
				End If

				' Progress is reported as the combined added and updated totals against
				' gtotalRecord. Those counters are shared globals, so they also include rows
				' counted before this call.
				RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
			Catch ex As Exception
				' Disposes the command that was in use when the failure happened, then logs the
				' ListID and the SQL text built so far. Nothing is rethrown, so the loop goes on
				' with the next record.
				If commandOracle IsNot Nothing Then commandOracle.Dispose()
				glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" + _ItemPayment.ListID + ". " + Sql + " " + ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
			End Try
		Next

		' This second pass visits the list in the same order and runs whether or not a record
		' failed in the first pass.
		For Each _ItemPayment In _itemPaymentList
			Try
				RaiseEvent StatusEvent("Sending to database: Item")

				' As in the first pass, cancelling ends the whole method. Records after this point
				' get no items row.
				If gCancel = True Then
					RaiseEvent CancelEvent()
					Exit Sub
				Else

					' delete first to make sure no duplicate
					DeleteListRecordFromDB("items", _ItemPayment.ListID, False)

					' The items row uses the same paired-list scheme as the itempayment INSERT:
					' Sql1 holds the columns and Sql2 the placeholders.
					Sql1 = ""
					Sql2 = ""
					Sql = "INSERT INTO items ( "
					commandOracle = New OracleCommand
					With commandOracle
						.Parameters.Clear()

						If _ItemPayment.ListID <> "" Then
							.Parameters.Add(New OracleParameter("ListID", _ItemPayment.ListID))
							Sql1 &= "ListID"
							Sql2 &= ":ListID"
						End If

						If _ItemPayment.Name <> "" Then
							' The record's Name is stored in the items table's FullName column.
							.Parameters.Add(New OracleParameter("FullName", _ItemPayment.Name))
							Sql1 &= ",FullName"
							Sql2 &= ",:FullName"
						End If

						' TableName is always sent, even when every optional field is empty. Its
						' value is TableNameDB.
						.Parameters.Add(New OracleParameter("TableName", TableNameDB))
						Sql1 &= ",TableName"
						Sql2 &= ",:TableName"

						If _ItemPayment.BarCodeValue <> "" Then
							.Parameters.Add(New OracleParameter("BarCodeValue", _ItemPayment.BarCodeValue))
							Sql1 &= ",BarCodeValue"
							Sql2 &= ",:BarCodeValue"
						End If

						If _ItemPayment.ExternalGUID <> "" Then
							.Parameters.Add(New OracleParameter("ExternalGUID", _ItemPayment.ExternalGUID))
							Sql1 &= ",ExternalGUID"
							Sql2 &= ",:ExternalGUID"
						End If

						' Example: ListID and Name only give "INSERT INTO items (
						' ListID,FullName,TableName ) VALUES ( :ListID,:FullName,:TableName )".
						Sql &= Sql1 & " ) VALUES ( " & Sql2 & " )"

						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = Sql
					End With

					' No counter is changed here, so items rows do not affect the totals reported
					' through RecordEvent.
					commandOracle.ExecuteNonQuery()
					commandOracle.Dispose()

				End If
			Catch ex As Exception
				' A failed items insert is logged with its ListID and SQL text, reported through
				' NewError, and the loop goes on to the next record.
				glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" + _ItemPayment.ListID + ". " + Sql + " " + ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
			End Try
		Next
	End Sub

#End Region

End Class
