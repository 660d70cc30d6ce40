' Writes a list of BillPaymentCheck records into an Oracle database in two passes over the same
' list. The first pass upserts each parent row in billpaymentcheck: a COUNT by TxnID chooses
' between an UPDATE and an INSERT, and each statement is built only from fields whose text is
' non-empty, with one bound parameter per field. The second pass, when sub-table population is
' enabled, inserts each parent's appliedToTxnRetList rows into appliedtotxnret after calling
' DeleteChildRecordFromDB for that parent. Both passes share the command, connection, cancel flag
' and row counters held outside this method, raise progress events, and log a failed row without
' stopping the loop.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Data.SqlClient

Partial Public Class BillPaymentChecks

  ''' <summary>
  ''' Runs both passes for the given list. oConnOracle must already be open, because nothing here
  ''' opens it. A cancel request ends the whole method at once, so a cancel during the first pass
  ''' also skips every child insert.
  ''' </summary>
  Private Sub OraclePopulate(ByVal _billPaymentCheckList As List(Of BillPaymentCheck))
    ' Holds the text of the existence query. It is kept apart from commandText so the UPDATE or
    ' INSERT text is never mixed with the COUNT query.
    Dim varcommandText As String = ""
    ' Declared outside the loops, so the catch handlers log whatever text was assigned last. That
    ' text can belong to an earlier record if this record failed before its own text was built.
    Dim commandText As String = ""
    Dim fieldsText As String = ""
    Dim valuesText As String = ""
    ' An Object rather than a number because it receives the ExecuteScalar result. Option Strict
    ' Off lets the later comparison with 0 go through late binding. It is declared outside the
    ' loop, so it carries its value from one record to the next.
    Dim count As Object = 0
    ' Counts the child rows sent so far for the current parent only. It is reset for each parent.
    Dim childCount As Long
    ' Running total of child rows across all parents in the first pass. It is the denominator for
    ' ChildRecordEvent in the second pass.
    Dim _totalCount As Long = 0

    For Each rec As BillPaymentCheck In _billPaymentCheckList
      Try
        ' Raised once per parent record, before the cancel check, so the status shows even for a
        ' record that is then cancelled.
        RaiseEvent StatusEvent("Sending to database: BillPaymentCheck")
        ' gCancel is checked once per parent. A record already being written is finished before
        ' the next check sees the flag.
        If gCancel = True Then
          RaiseEvent CancelEvent()
          Exit Sub
        End If

        ' The existence query runs only when one of these flags is set. When none is set, no query
        ' runs and count keeps its earlier value: 0 before any query has run, otherwise the result
        ' for the previous record. That value then decides UPDATE or INSERT for this record.
        If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
          varcommandText = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = :TxnID"
          ' A fresh command is built on the shared commandOracle field, with TxnID as the only
          ' parameter.
          commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(varcommandText, oConnOracle)
          commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", rec.TxnID))
          ' COUNT(*) always returns a single row, so the scalar is a number even when no row
          ' matches.
          count = commandOracle.ExecuteScalar()
        End If

        ' A count of 1 or more takes the UPDATE path. Zero takes the INSERT path, so a TxnID
        ' already in the table is rewritten rather than duplicated.
        If count > 0 Then
          ' The trailing space after Set is what the Replace below matches when the first field
          ' added is not TimeCreated.
          commandText = "UPDATE billpaymentcheck Set "
          commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
          With commandOracle
            ' The command is brand new, so Clear has no effect here. Every parameter below is
            ' added in the same order its placeholder is written into the text.
            .Parameters.Clear()
            ' TimeCreated is the only SET field appended without a leading comma. Every later
            ' field starts with a comma, so the text stays a valid list whether or not TimeCreated
            ' is present.
            If rec.TimeCreated <> "" Then
              ' The date and decimal fields are converted here from their text form. Text that
              ' does not parse makes Convert throw, and the Catch below logs the error and moves
              ' on to the next record.
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
              commandText += "TimeCreated=:TimeCreated"
            End If
            If rec.TimeModified <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
              commandText += ",TimeModified=:TimeModified"
            End If
            If rec.EditSequence <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", rec.EditSequence))
              commandText += ",EditSequence=:EditSequence"
            End If
            If rec.TxnNumber <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", rec.TxnNumber))
              commandText += ",TxnNumber=:TxnNumber"
            End If
            If rec.PayeeEntityRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", rec.PayeeEntityRef_ListID))
              commandText += ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
            End If
            If rec.PayeeEntityRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", rec.PayeeEntityRef_FullName))
              commandText += ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
            End If
            If rec.APAccountRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_ListID", rec.APAccountRef_ListID))
              commandText += ",APAccountRef_ListID=:APAccountRef_ListID"
            End If
            If rec.APAccountRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_FullName", rec.APAccountRef_FullName))
              commandText += ",APAccountRef_FullName=:APAccountRef_FullName"
            End If
            If rec.TxnDate <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(rec.TxnDate)))
              commandText += ",TxnDate=:TxnDate"
            End If
            If rec.BankAccountRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_ListID", rec.BankAccountRef_ListID))
              commandText += ",BankAccountRef_ListID=:BankAccountRef_ListID"
            End If
            If rec.BankAccountRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_FullName", rec.BankAccountRef_FullName))
              commandText += ",BankAccountRef_FullName=:BankAccountRef_FullName"
            End If
            ' Amount, ExchangeRate and AmountInHomeCurrency are sent as Decimal values, not text.
            ' Empty text skips the column entirely, so an UPDATE leaves the stored value unchanged
            ' rather than clearing it.
            If rec.Amount <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(rec.Amount)))
              commandText += ",Amount=:Amount"
            End If
            If rec.CurrencyRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", rec.CurrencyRef_ListID))
              commandText += ",CurrencyRef_ListID=:CurrencyRef_ListID"
            End If
            If rec.CurrencyRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", rec.CurrencyRef_FullName))
              commandText += ",CurrencyRef_FullName=:CurrencyRef_FullName"
            End If
            If rec.ExchangeRate <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(rec.ExchangeRate)))
              commandText += ",ExchangeRate=:ExchangeRate"
            End If
            If rec.AmountInHomeCurrency <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(rec.AmountInHomeCurrency)))
              commandText += ",AmountInHomeCurrency=:AmountInHomeCurrency"
            End If
            If rec.RefNumber <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", rec.RefNumber))
              commandText += ",RefNumber=:RefNumber"
            End If
            If rec.Memo <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", rec.Memo))
              commandText += ",Memo=:Memo"
            End If
            If rec.Address_Addr1 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", rec.Address_Addr1))
              commandText += ",Address_Addr1=:Address_Addr1"
            End If
            If rec.Address_Addr2 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", rec.Address_Addr2))
              commandText += ",Address_Addr2=:Address_Addr2"
            End If
            If rec.Address_Addr3 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", rec.Address_Addr3))
              commandText += ",Address_Addr3=:Address_Addr3"
            End If
            If rec.Address_Addr4 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", rec.Address_Addr4))
              commandText += ",Address_Addr4=:Address_Addr4"
            End If
            If rec.Address_Addr5 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", rec.Address_Addr5))
              commandText += ",Address_Addr5=:Address_Addr5"
            End If
            If rec.Address_City <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", rec.Address_City))
              commandText += ",Address_City=:Address_City"
            End If
            If rec.Address_State <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", rec.Address_State))
              commandText += ",Address_State=:Address_State"
            End If
            If rec.Address_PostalCode <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", rec.Address_PostalCode))
              commandText += ",Address_PostalCode=:Address_PostalCode"
            End If
            If rec.Address_Country <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", rec.Address_Country))
              commandText += ",Address_Country=:Address_Country"
            End If
            If rec.Address_Note <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", rec.Address_Note))
              commandText += ",Address_Note=:Address_Note"
            End If
            ' IsToBePrinted and ExternalGUID are passed through as their string text with no
            ' conversion.
            If rec.IsToBePrinted <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", rec.IsToBePrinted))
              commandText += ",IsToBePrinted=:IsToBePrinted"
            End If
            If rec.ExternalGUID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", rec.ExternalGUID))
              commandText += ",ExternalGUID=:ExternalGUID"
            End If
            ' UserData is written only when non-empty, the same as every other field. It is not
            ' tied to the gSupportUserDataField flag that guards the existence query.
            If rec.UserData <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", rec.UserData))
              commandText += ",UserData=:UserData"
            End If
            ' Removes the leading comma left when TimeCreated is empty. For example, with only
            ' Amount and Memo set, the text "UPDATE billpaymentcheck Set
            ' ,Amount=:Amount,Memo=:Memo" becomes "UPDATE billpaymentcheck Set
            ' Amount=:Amount,Memo=:Memo".
            commandText = commandText.Replace(" Set ,", " Set ")
            ' TxnID is added last because its placeholder comes last, in the WHERE clause.
            ' OracleCommand binds by position unless BindByName is set, so the parameter order
            ' must match the placeholder order.
            If rec.TxnID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", rec.TxnID))
              ' Example: with only TimeCreated, Amount and TxnID set, the text becomes "UPDATE
              ' billpaymentcheck Set TimeCreated=:TimeCreated,Amount=:Amount WHERE TxnID=:TxnID".
              commandText += " WHERE TxnID=:TxnID"
            End If
            ' The connection, type and final text are assigned only after every field is appended,
            ' because commandText is not complete until then.
            .Connection = oConnOracle
            .CommandType = CommandType.Text
            .CommandText = commandText
          End With
          commandOracle.ExecuteNonQuery()
          ' Counted only after ExecuteNonQuery returns without an exception. It counts statements
          ' run, not the number of rows Oracle reports as changed.
          GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
        Else

          ' Both lists are cleared for each record, because they are shared across iterations and
          ' would otherwise collect the previous record's columns.
          fieldsText = ""
          valuesText = ""
          commandText = "INSERT INTO billpaymentcheck ( "
          commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
          With commandOracle
            .Parameters.Clear()
            ' TxnID comes first and has no leading comma. Every later column begins with a comma,
            ' so the column list and value list grow in step.
            If rec.TxnID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", rec.TxnID))
              fieldsText += "TxnID"
              valuesText += ":TxnID"
            End If
            ' The same conversions as on the UPDATE path apply, so a value that fails to parse
            ' fails the INSERT for this record in the same way.
            If rec.TimeCreated <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
              fieldsText += ",TimeCreated"
              valuesText += ",:TimeCreated"
            End If
            If rec.TimeModified <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
              fieldsText += ",TimeModified"
              valuesText += ",:TimeModified"
            End If
            If rec.EditSequence <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", rec.EditSequence))
              fieldsText += ",EditSequence"
              valuesText += ",:EditSequence"
            End If
            If rec.TxnNumber <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", rec.TxnNumber))
              fieldsText += ",TxnNumber"
              valuesText += ",:TxnNumber"
            End If
            If rec.PayeeEntityRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", rec.PayeeEntityRef_ListID))
              fieldsText += ",PayeeEntityRef_ListID"
              valuesText += ",:PayeeEntityRef_ListID"
            End If
            If rec.PayeeEntityRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", rec.PayeeEntityRef_FullName))
              fieldsText += ",PayeeEntityRef_FullName"
              valuesText += ",:PayeeEntityRef_FullName"
            End If
            If rec.APAccountRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_ListID", rec.APAccountRef_ListID))
              fieldsText += ",APAccountRef_ListID"
              valuesText += ",:APAccountRef_ListID"
            End If
            If rec.APAccountRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_FullName", rec.APAccountRef_FullName))
              fieldsText += ",APAccountRef_FullName"
              valuesText += ",:APAccountRef_FullName"
            End If
            If rec.TxnDate <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(rec.TxnDate)))
              fieldsText += ",TxnDate"
              valuesText += ",:TxnDate"
            End If
            If rec.BankAccountRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_ListID", rec.BankAccountRef_ListID))
              fieldsText += ",BankAccountRef_ListID"
              valuesText += ",:BankAccountRef_ListID"
            End If
            If rec.BankAccountRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankAccountRef_FullName", rec.BankAccountRef_FullName))
              fieldsText += ",BankAccountRef_FullName"
              valuesText += ",:BankAccountRef_FullName"
            End If
            If rec.Amount <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(rec.Amount)))
              fieldsText += ",Amount"
              valuesText += ",:Amount"
            End If
            If rec.CurrencyRef_ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", rec.CurrencyRef_ListID))
              fieldsText += ",CurrencyRef_ListID"
              valuesText += ",:CurrencyRef_ListID"
            End If
            If rec.CurrencyRef_FullName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", rec.CurrencyRef_FullName))
              fieldsText += ",CurrencyRef_FullName"
              valuesText += ",:CurrencyRef_FullName"
            End If
            If rec.ExchangeRate <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(rec.ExchangeRate)))
              fieldsText += ",ExchangeRate"
              valuesText += ",:ExchangeRate"
            End If
            If rec.AmountInHomeCurrency <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(rec.AmountInHomeCurrency)))
              fieldsText += ",AmountInHomeCurrency"
              valuesText += ",:AmountInHomeCurrency"
            End If
            If rec.RefNumber <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", rec.RefNumber))
              fieldsText += ",RefNumber"
              valuesText += ",:RefNumber"
            End If
            If rec.Memo <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", rec.Memo))
              fieldsText += ",Memo"
              valuesText += ",:Memo"
            End If
            If rec.Address_Addr1 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", rec.Address_Addr1))
              fieldsText += ",Address_Addr1"
              valuesText += ",:Address_Addr1"
            End If
            If rec.Address_Addr2 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", rec.Address_Addr2))
              fieldsText += ",Address_Addr2"
              valuesText += ",:Address_Addr2"
            End If
            If rec.Address_Addr3 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", rec.Address_Addr3))
              fieldsText += ",Address_Addr3"
              valuesText += ",:Address_Addr3"
            End If
            If rec.Address_Addr4 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", rec.Address_Addr4))
              fieldsText += ",Address_Addr4"
              valuesText += ",:Address_Addr4"
            End If
            If rec.Address_Addr5 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", rec.Address_Addr5))
              fieldsText += ",Address_Addr5"
              valuesText += ",:Address_Addr5"
            End If
            If rec.Address_City <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", rec.Address_City))
              fieldsText += ",Address_City"
              valuesText += ",:Address_City"
            End If
            If rec.Address_State <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", rec.Address_State))
              fieldsText += ",Address_State"
              valuesText += ",:Address_State"
            End If
            If rec.Address_PostalCode <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", rec.Address_PostalCode))
              fieldsText += ",Address_PostalCode"
              valuesText += ",:Address_PostalCode"
            End If
            If rec.Address_Country <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", rec.Address_Country))
              fieldsText += ",Address_Country"
              valuesText += ",:Address_Country"
            End If
            If rec.Address_Note <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", rec.Address_Note))
              fieldsText += ",Address_Note"
              valuesText += ",:Address_Note"
            End If
            If rec.IsToBePrinted <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", rec.IsToBePrinted))
              fieldsText += ",IsToBePrinted"
              valuesText += ",:IsToBePrinted"
            End If
            If rec.ExternalGUID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", rec.ExternalGUID))
              fieldsText += ",ExternalGUID"
              valuesText += ",:ExternalGUID"
            End If
            If rec.UserData <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", rec.UserData))
              fieldsText += ",UserData"
              valuesText += ",:UserData"
            End If

            ' Joins the column list and placeholder list. With only TxnID and Amount set this
            ' gives "INSERT INTO billpaymentcheck ( TxnID,Amount ) VALUES ( :TxnID,:Amount )".
            commandText = commandText + fieldsText + " ) VALUES ( " + valuesText + " )"
            .Connection = oConnOracle
            .CommandType = CommandType.Text
            .CommandText = commandText
          End With
          ' Parameters were added in the same order as their placeholders, which keeps positional
          ' binding correct. Any new column must be added to fieldsText, valuesText and Parameters
          ' together.
          commandOracle.ExecuteNonQuery()
          GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
        End If
        ' Reports progress as the number of rows added plus rows updated, out of gtotalRecord.
        ' Records that failed are not counted, so progress can end below the total.
        RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
        '--- Child Table Population
        _totalCount = _totalCount + rec.appliedToTxnRetList.Count
      Catch ex As Exception
        ' Uses the parent's TxnID to identify the failed record. The logged text is the last
        ' commandText assigned, which shows the statement that was being sent when the failure
        ' came after the text was built.
        Module_SDKCore.glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + rec.TxnID + ". " + commandText + " " + ex.Message, gMyName, False)
        ' Records the failure against TableNameQB and the parent's TxnID. The loop then continues
        ' with the next record.
        NewError(TableNameQB, "Populating Oracle  db", ex.Message, rec.TxnID)
      End Try
    Next

    ' The second pass walks the same list again, after every parent has been written. Each
    ' parent's row therefore exists, or has failed, before any of its children are inserted.
    For Each rec As BillPaymentCheck In _billPaymentCheckList

      ' When sub-table population is off, this loop visits each parent without doing anything.
      If gSupportSubTablesPopulate Then
        ' Parents with no children are skipped. They get no cancel check and no
        ' DeleteChildRecordFromDB call.
        If rec.appliedToTxnRetList.Count > 0 Then
          If gCancel = True Then
            RaiseEvent CancelEvent()
            Exit Sub
          End If
          ' Runs once per parent that has children, before any of that parent's child inserts,
          ' with the child table name and the parent's TxnID.
          DeleteChildRecordFromDB("appliedtotxnret", rec.TxnID)
          ' Names the child table being filled. The matching call with an empty name after the
          ' child loop marks the end of that table's rows for this parent.
          RaiseEvent ChildTableEvent("AppliedToTxnRet")
          RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
          childCount = 0
          For Each recx As AppliedToTxnRet In rec.appliedToTxnRetList
            Try
              childCount = childCount + 1
              ' The counter restarts at 1 for each parent, but the total covers the children of
              ' every parent counted in the first pass. The reported position therefore resets per
              ' parent against one shared total. Both values are narrowed to Integer.
              RaiseEvent ChildRecordEvent(CInt(childCount), CInt(_totalCount))
              fieldsText = ""
              valuesText = ""
              ' Child rows are only ever inserted, never updated. Any earlier rows for this parent
              ' are handled only by the DeleteChildRecordFromDB call above.
              commandText = "INSERT INTO appliedtotxnret ( "
              commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
              With commandOracle
                .Parameters.Clear()
                ' As with the parent INSERT, TxnID opens both lists without a comma. Here TxnID is
                ' the child row's own value, not the parent's.
                If recx.TxnID <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", recx.TxnID))
                  fieldsText += "TxnID"
                  valuesText += ":TxnID"
                End If
                If recx.TxnType <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", recx.TxnType))
                  fieldsText += ",TxnType"
                  valuesText += ",:TxnType"
                End If
                If recx.TxnDate <> "" Then
                  ' Converts the child's date and amount text the same way as the parent fields. A
                  ' value that fails to parse fails only this child row.
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(recx.TxnDate)))
                  fieldsText += ",TxnDate"
                  valuesText += ",:TxnDate"
                End If
                If recx.RefNumber <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", recx.RefNumber))
                  fieldsText += ",RefNumber"
                  valuesText += ",:RefNumber"
                End If
                If recx.BalanceRemaining <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", Convert.ToDecimal(recx.BalanceRemaining)))
                  fieldsText += ",BalanceRemaining"
                  valuesText += ",:BalanceRemaining"
                End If
                If recx.CreditRemaining <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemaining", Convert.ToDecimal(recx.CreditRemaining)))
                  fieldsText += ",CreditRemaining"
                  valuesText += ",:CreditRemaining"
                End If
                If recx.CreditRemainingInHomeCurrency <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(recx.CreditRemainingInHomeCurrency)))
                  fieldsText += ",CreditRemainingInHomeCurrency"
                  valuesText += ",:CreditRemainingInHomeCurrency"
                End If
                If recx.RefundAmountInHomeCurrency <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(recx.RefundAmountInHomeCurrency)))
                  fieldsText += ",RefundAmountInHomeCurrency"
                  valuesText += ",:RefundAmountInHomeCurrency"
                End If
                If recx.Amount <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(recx.Amount)))
                  fieldsText += ",Amount"
                  valuesText += ",:Amount"
                End If
                If recx.DiscountAmount <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAmount", Convert.ToDecimal(recx.DiscountAmount)))
                  fieldsText += ",DiscountAmount"
                  valuesText += ",:DiscountAmount"
                End If
                If recx.DiscountAccountRef_ListID <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_ListID", recx.DiscountAccountRef_ListID))
                  fieldsText += ",DiscountAccountRef_ListID"
                  valuesText += ",:DiscountAccountRef_ListID"
                End If
                If recx.DiscountAccountRef_FullName <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_FullName", recx.DiscountAccountRef_FullName))
                  fieldsText += ",DiscountAccountRef_FullName"
                  valuesText += ",:DiscountAccountRef_FullName"
                End If
                If recx.DiscountClassRef_ListID <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_ListID", recx.DiscountClassRef_ListID))
                  fieldsText += ",DiscountClassRef_ListID"
                  valuesText += ",:DiscountClassRef_ListID"
                End If
                If recx.DiscountClassRef_FullName <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_FullName", recx.DiscountClassRef_FullName))
                  fieldsText += ",DiscountClassRef_FullName"
                  valuesText += ",:DiscountClassRef_FullName"
                End If

                ' PARENT_IDKEY is taken from the child record as it stands. This method never sets
                ' it from the parent's TxnID.
                If recx.PARENT_IDKEY <> "" Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", recx.PARENT_IDKEY))
                  fieldsText += ",PARENT_IDKEY"
                  valuesText += ",:PARENT_IDKEY"
                End If
                ' A SeqNum of -1 leaves the column out of the insert. Any other value is sent as
                ' its string text, for example 3 is sent as "3".
                If recx.SeqNum <> -1 Then
                  .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", recx.SeqNum.ToString))
                  fieldsText += ",SeqNum"
                  valuesText += ",:SeqNum"
                End If
                ' With only TxnID and SeqNum set this gives "INSERT INTO appliedtotxnret (
                ' TxnID,SeqNum ) VALUES ( :TxnID,:SeqNum )".
                commandText = commandText + fieldsText + " ) VALUES ( " + valuesText + " )"
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = commandText
              End With
              ' No row counter is changed for child inserts. Only the parent counters feed
              ' RecordEvent.
              commandOracle.ExecuteNonQuery()
            Catch ex As Exception
              ' A failed child row is logged with the child's own TxnID, not the parent's. The
              ' loop continues with the next child.
              Module_SDKCore.glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + recx.TxnID + ". " + commandText + " " + ex.Message, gMyName, False)
              NewError("AppliedToTxnRet", "Populating Oracle  db", ex.Message, recx.TxnID)
            End Try
          Next
          ' Sent once per parent that had children, after all its children were attempted,
          ' including any that failed.
          RaiseEvent ChildTableEvent("")
        End If
      End If

    Next
  End Sub

End Class
