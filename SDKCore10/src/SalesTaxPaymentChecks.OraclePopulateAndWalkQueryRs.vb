' Copies sales tax payment check records into two Oracle tables, and reads such records out of a
' response XML document. OraclePopulate writes in two passes over one list: first it updates or
' inserts a row per parent record in salestaxpaymentcheck, then it can replace each parent's line
' rows in salestaxpaymentchecklineret. WalkSalesTaxPaymentCheckQueryRs takes the matching response
' element from the XML text and hands each SalesTaxPaymentCheckRet node, with the list, to
' WalkSalesTaxPaymentCheckRet. Both methods read the shared gCancel flag and log failures through
' glog and NewError. OraclePopulate also uses the shared oConnOracle connection, the commandOracle
' field and the global row counters.
#Region "Imports"
Imports System.Xml
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports Oracle.ManagedDataAccess.Client
#End Region

Partial Public Class SalesTaxPaymentChecks


#Region "Events"

#End Region

    ''' <summary>
    ''' Writes every record in the list to Oracle. Each statement lists only the columns whose field
    ''' is non-empty. Parameters are bound by position, because that is the default for
    ''' Oracle.ManagedDataAccess OracleCommand. For that reason the order of the Parameters.Add
    ''' calls must match the order of the placeholders in the text. An exception on one record is
    ''' logged, and the loop goes on with the next record.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Dim cmd As String
        cmd = ""
        Dim cmd1 As String
        cmd1 = ""
        Dim cmd2 As String
        cmd2 = ""
        Dim cmd3 As String
        cmd3 = ""
        ' Holds the result of the COUNT query. It is declared outside the loop, so when the query
        ' is skipped for a record, the value from the previous record is kept. Before any query
        ' has run, that value is the starting 0.
        Dim _Count As Object
        _Count = 0
        ' Running total of line items over all parents written in the first pass. The second pass
        ' reports it as the overall total in ChildRecordEvent.
        Dim countChildren As Long
        countChildren = 0
        For Each dr In _salesTaxPaymentCheckList

            Try


                ' Cancelling raises CancelEvent and returns at once. Rows already written stay in
                ' the database and are not rolled back.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                cmd1 = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheck")
                ' The existence check runs only if one of these three flags allows it. If none
                ' does, _Count keeps its earlier value, which is 0 at the start, and the record
                ' goes to the INSERT branch.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    cmd = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(cmd, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                    _Count = commandOracle.ExecuteScalar()
                End If
                ' ExecuteScalar returns the count as an Object, so this comparison is resolved at
                ' run time. A count of 1 or more chooses UPDATE, and 0 chooses INSERT.
                If _Count > 0 Then
                    cmd1 = "UPDATE salestaxpaymentcheck Set "
                    ' A new command is built for every record. Parameters from the COUNT query are
                    ' therefore not carried into this statement.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' Only this SET item has no leading comma; when TimeCreated is empty, the
                        ' leading comma after "Set" is removed before the WHERE. An empty field is
                        ' left out of the SET list, so the stored value stays unchanged.
                        If dr.TimeCreated <> "" Then
                            ' Date and number fields are converted from text here. Text that
                            ' cannot be parsed throws, which sends the whole record to the Catch
                            ' below, so no row is written for it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            cmd1 += "TimeCreated=:TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            cmd1 += ",TimeModified=:TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                            cmd1 += ",EditSequence=:EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", dr.TxnNumber))
                            cmd1 += ",TxnNumber=:TxnNumber"
                        End If
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID))
                            cmd1 += ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName))
                            cmd1 += ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                            cmd1 += ",TxnDate=:TxnDate"
                        End If
                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_ListID", dr.BankAccountRef_ListID))
                            cmd1 += ",BankAccountRef_ListID=:BankAccountRef_ListID"
                        End If
                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_FullName", dr.BankAccountRef_FullName))
                            cmd1 += ",BankAccountRef_FullName=:BankAccountRef_FullName"
                        End If
                        If dr.Amount <> "" Then
                            ' Amount is sent as a Decimal. Convert.ToDecimal reads the text using
                            ' the current culture.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(dr.Amount)))
                            cmd1 += ",Amount=:Amount"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", dr.RefNumber))
                            cmd1 += ",RefNumber=:RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", dr.Memo))
                            cmd1 += ",Memo=:Memo"
                        End If
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr1", dr.Address_Addr1))
                            cmd1 += ",Address_Addr1=:Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", dr.Address_Addr2))
                            cmd1 += ",Address_Addr2=:Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", dr.Address_Addr3))
                            cmd1 += ",Address_Addr3=:Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", dr.Address_Addr4))
                            cmd1 += ",Address_Addr4=:Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", dr.Address_Addr5))
                            cmd1 += ",Address_Addr5=:Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", dr.Address_City))
                            cmd1 += ",Address_City=:Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", dr.Address_State))
                            cmd1 += ",Address_State=:Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", dr.Address_PostalCode))
                            cmd1 += ",Address_PostalCode=:Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", dr.Address_Country))
                            cmd1 += ",Address_Country=:Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", dr.Address_Note))
                            cmd1 += ",Address_Note=:Address_Note"
                        End If
                        If dr.IsToBePrinted <> "" Then
                            ' The flag is passed as the raw string from the record, not converted
                            ' to a Boolean.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", dr.IsToBePrinted))
                            cmd1 += ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                            cmd1 += ",ExternalGUID=:ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                            cmd1 += ",UserData=:UserData"
                        End If
                        ' Strips the comma left after "Set" when TimeCreated is empty. For
                        ' example, with only Memo set, "UPDATE salestaxpaymentcheck Set
                        ' ,Memo=:Memo" becomes "UPDATE salestaxpaymentcheck Set Memo=:Memo".
                        cmd1 = cmd1.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        ' TxnID is added after all SET parameters so that its position matches the
                        ' WHERE placeholder at the end of the text.
                        If dr.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                            cmd1 += " WHERE TxnID=:TxnID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = cmd1
                    End With
                    ' The command is disposed right after it runs. The field is then reassigned
                    ' for the next record.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted once per record for which the UPDATE ran without an exception,
                    ' whatever number of rows the statement changed.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    cmd2 = ""
                    cmd3 = ""
                    ' cmd2 collects the column names and cmd3 collects the matching placeholders.
                    ' Both are filled in the same order as the parameters.
                    cmd1 = "INSERT INTO salestaxpaymentcheck ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' TxnID comes first and has no leading comma. Each later column begins
                        ' with a comma.
                        If dr.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                            cmd2 += "TxnID"
                            cmd3 += ":TxnID"
                        End If
                        If dr.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            cmd2 += ",TimeCreated"
                            cmd3 += ",:TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            cmd2 += ",TimeModified"
                            cmd3 += ",:TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                            cmd2 += ",EditSequence"
                            cmd3 += ",:EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", dr.TxnNumber))
                            cmd2 += ",TxnNumber"
                            cmd3 += ",:TxnNumber"
                        End If
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID))
                            cmd2 += ",PayeeEntityRef_ListID"
                            cmd3 += ",:PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName))
                            cmd2 += ",PayeeEntityRef_FullName"
                            cmd3 += ",:PayeeEntityRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                            cmd2 += ",TxnDate"
                            cmd3 += ",:TxnDate"
                        End If
                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_ListID", dr.BankAccountRef_ListID))
                            cmd2 += ",BankAccountRef_ListID"
                            cmd3 += ",:BankAccountRef_ListID"
                        End If
                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_FullName", dr.BankAccountRef_FullName))
                            cmd2 += ",BankAccountRef_FullName"
                            cmd3 += ",:BankAccountRef_FullName"
                        End If
                        If dr.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(dr.Amount)))
                            cmd2 += ",Amount"
                            cmd3 += ",:Amount"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", dr.RefNumber))
                            cmd2 += ",RefNumber"
                            cmd3 += ",:RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", dr.Memo))
                            cmd2 += ",Memo"
                            cmd3 += ",:Memo"
                        End If
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr1", dr.Address_Addr1))
                            cmd2 += ",Address_Addr1"
                            cmd3 += ",:Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", dr.Address_Addr2))
                            cmd2 += ",Address_Addr2"
                            cmd3 += ",:Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", dr.Address_Addr3))
                            cmd2 += ",Address_Addr3"
                            cmd3 += ",:Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", dr.Address_Addr4))
                            cmd2 += ",Address_Addr4"
                            cmd3 += ",:Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", dr.Address_Addr5))
                            cmd2 += ",Address_Addr5"
                            cmd3 += ",:Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", dr.Address_City))
                            cmd2 += ",Address_City"
                            cmd3 += ",:Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", dr.Address_State))
                            cmd2 += ",Address_State"
                            cmd3 += ",:Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", dr.Address_PostalCode))
                            cmd2 += ",Address_PostalCode"
                            cmd3 += ",:Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", dr.Address_Country))
                            cmd2 += ",Address_Country"
                            cmd3 += ",:Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", dr.Address_Note))
                            cmd2 += ",Address_Note"
                            cmd3 += ",:Address_Note"
                        End If
                        If dr.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", dr.IsToBePrinted))
                            cmd2 += ",IsToBePrinted"
                            cmd3 += ",:IsToBePrinted"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                            cmd2 += ",ExternalGUID"
                            cmd3 += ",:ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                            cmd2 += ",UserData"
                            cmd3 += ",:UserData"
                        End If
                        ' Joins the two lists. With only TxnID and Amount set, the text becomes
                        ' "INSERT INTO salestaxpaymentcheck ( TxnID,Amount ) VALUES (
                        ' :TxnID,:Amount )".
                        cmd1 += cmd2 & " ) VALUES ( " & cmd3 & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = cmd1
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
                ' Reports progress as inserts plus updates so far, against the expected total in
                ' gtotalRecord.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
                ' Added only after the parent write succeeded. Lines of a record that failed are
                ' left out of this total.
                countChildren += dr.salesTaxPaymentCheckLineRetList.Count
            Catch ex As Exception
                ' The log entry includes the partly built SQL text in cmd1, which helps locate the
                ' field that failed.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dr.TxnID & ". " & cmd1 & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try

        Next
        ' The second pass runs only after every parent record has been handled. A line is written
        ' even when its parent's write failed in the first pass.
        If gSupportSubTablesPopulate Then
            For Each dr In _salesTaxPaymentCheckList
                ' Parents with no lines are skipped, so their existing child rows in the database
                ' are not deleted.
                If dr.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    ' For each parent, every existing line row for its TxnID is deleted first, and
                    ' then all current lines are inserted. Re-running the import therefore
                    ' replaces the lines instead of duplicating them. An exception abandons the
                    ' parent's remaining lines, and rows already deleted or inserted are not
                    ' restored.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Insert logic for one to many recordset into subtable

                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", dr.TxnID)
                        RaiseEvent ChildTableEvent("SalesTaxPaymentCheckLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")
                        Dim rCount As Long
                        rCount = 0
                        For Each item In dr.salesTaxPaymentCheckLineRetList
                            ' rCount restarts at 0 for each parent, while countChildren is the
                            ' total for the whole list. For example, a second parent with 2 lines
                            ' reports 1 and 2 against a total of 5.
                            rCount += 1
                            ' CInt throws an overflow error if either count is above the Int32
                            ' maximum.
                            RaiseEvent ChildRecordEvent(CInt(rCount), CInt(countChildren))
                            cmd2 = ""
                            cmd3 = ""
                            cmd1 = "INSERT INTO salestaxpaymentchecklineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                'create command string/ params
                                If item.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", item.TxnLineID))
                                    cmd2 += "TxnLineID"
                                    cmd3 += ":TxnLineID"
                                End If
                                If item.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", item.ItemSalesTaxRef_ListID))
                                    cmd2 += ",ItemSalesTaxRef_ListID"
                                    cmd3 += ",:ItemSalesTaxRef_ListID"
                                End If
                                If item.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", item.ItemSalesTaxRef_FullName))
                                    cmd2 += ",ItemSalesTaxRef_FullName"
                                    cmd3 += ",:ItemSalesTaxRef_FullName"
                                End If
                                If item.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(item.Amount)))
                                    cmd2 += ",Amount"
                                    cmd3 += ",:Amount"
                                End If
                                If item.TaxAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(item.TaxAmount)))
                                    cmd2 += ",TaxAmount"
                                    cmd3 += ",:TaxAmount"
                                End If
                                ' Links the line to its parent row. The value comes from the line
                                ' item and is not set here.
                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", item.PARENT_IDKEY))
                                    cmd2 += ",PARENT_IDKEY"
                                    cmd3 += ",:PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number, and the column is then left
                                ' out of the INSERT. Any other value is sent as text.
                                If item.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", item.SeqNum.ToString))
                                    cmd2 += ",SeqNum"
                                    cmd3 += ",:SeqNum"
                                End If
                                ' With TxnLineID, Amount and SeqNum set, the text becomes "INSERT
                                ' INTO salestaxpaymentchecklineret ( TxnLineID,Amount,SeqNum )
                                ' VALUES ( :TxnLineID,:Amount,:SeqNum )".
                                cmd1 += cmd2 & " ) VALUES ( " & cmd3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = cmd1
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        ' An empty name tells listeners that the line table for this parent is
                        ' finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs the same details as the parent Catch. cmd1 holds the statement of
                        ' the line that failed, or the last line built before the failure.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dr.TxnID & ". " & cmd1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Parses a response document and passes each SalesTaxPaymentCheckRet node, together with the
    ''' given list, to WalkSalesTaxPaymentCheckRet. Any parse or conversion exception is logged, and
    ''' the method then returns without rethrowing.
    ''' </summary>
    Private Sub WalkSalesTaxPaymentCheckQueryRs(ByVal _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' Unlike OraclePopulate, cancelling here returns without raising CancelEvent.
            If gCancel Then
                Exit Sub
            End If
            Dim xmlDoc As New XmlDocument
            Dim ItemsRetList As XmlNodeList
            Dim ItemRetList As XmlNode
            ' An empty _Response means the shared gResponse text is parsed instead. Text that is
            ' not well-formed XML throws, and the Catch below logs it.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            ' If both flags are True, _AddRs wins. If neither is set, the query response element
            ' is used.
            If _AddRs Then
                ItemsRetList = xmlDoc.GetElementsByTagName("SalesTaxPaymentCheckAddRs")
            ElseIf _ModRs Then
                ItemsRetList = xmlDoc.GetElementsByTagName("SalesTaxPaymentCheckModRs")
            Else '_QueryRs
                ItemsRetList = xmlDoc.GetElementsByTagName("SalesTaxPaymentCheckQueryRs")
            End If
            ' If no matching element exists, the method returns without adding anything and
            ' without changing gResponseNode.
            If ItemsRetList.Count > 0 Then
                ' Only the first matching response element is kept, and it is stored in the shared
                ' gResponseNode.
                gResponseNode = ItemsRetList.Item(0)
                ' Negative status codes skip the records. A status code that is not numeric makes
                ' Convert.ToInt32 throw, and the Catch handles it.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' An XPath starting with "//" searches the whole document, not only inside
                    ' gResponseNode. Every SalesTaxPaymentCheckRet in the response is therefore
                    ' matched.
                    Dim iNodeList As XmlNodeList = gResponseNode.SelectNodes("//SalesTaxPaymentCheckRet")
                    Dim i As Integer
                    For i = 0 To iNodeList.Count - 1
                        If gCancel Then
                            Exit Sub
                        End If

                        ItemRetList = iNodeList.Item(i)
                        ' Nodes are handed over in document order, one at a time, and gCancel is
                        ' checked before each one.
                        WalkSalesTaxPaymentCheckRet(ItemRetList, _salesTaxPaymentCheckList)
                    Next

                End If
            End If
        Catch ex As Exception
            ' Records handled before the exception are kept, and nodes after it are not processed.
            glog.LogEntry(gError, "Error Parsing SalesTaxPaymentCheck Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesTaxPaymentCheckQueryRs", ex.Message, "")
        End Try
    End Sub

End Class
