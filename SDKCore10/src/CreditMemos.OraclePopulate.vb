Imports System
Imports Enumerations
Imports System.Data
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.OleDb
Partial Public Class CreditMemos
    ''' <summary>
    ''' Writes the given credit memos to Oracle in separate passes over the same list. The first
    ''' pass writes every header. Then, only when gSupportSubTablesPopulate is set, the method
    ''' writes linked transactions for all memos, then lines for all memos, then line groups with
    ''' their nested lines. Every pass walks the whole list again, so a memo's children are still
    ''' written when its header failed in the first pass. A failure is logged per memo and the pass
    ''' moves on, and nothing in this method rolls back statements that have already run. The list
    ''' itself must not be Nothing, because the For Each below sits outside any Try.
    ''' </summary>
    Private Sub OraclePopulate(_creditMemoList As List(Of CreditMemo))
        ' SQLstatement is shared by every pass, so each Catch can log the statement that was being
        ' built when the failure happened.
        Dim SQLstatement As String = ""
        Dim SQLValues As String = ""
        Dim SQLInsert As String = ""
        Dim SQLCount As String = ""
        ' Holds the raw COUNT(*) result as an Object, so the test against 0 below is late-bound.
        ' It is initialised once, before the loop, not once per memo.
        Dim cnt As Object = 0
        Dim recCnt As Long = 0
        ' Totals gathered in the header pass and passed as the second value of ChildRecordEvent in
        ' the matching child pass.
        Dim LineCount As Long = 0
        Dim LineRetCount As Long = 0
        Dim LineGroupCount As Long = 0

        For Each rec As CreditMemo In _creditMemoList
            Try
                ' Checked once per memo, before any SQL is sent for it. A cancel therefore takes
                ' effect between memos: headers already written stay, and none of the child passes
                ' run.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Exit Sub rather than Exit For, so the child passes are skipped along with
                    ' the remaining headers.
                    Exit Sub
                End If
                ' Cleared first so that, if the count query throws, the log line below carries no
                ' statement left over from the previous memo.
                SQLstatement = ""
                'Check to see if table record already exists
                RaiseEvent StatusEvent("Sending to database: CreditMemo")
                ' The existence lookup runs when any of the three conditions holds: user data is
                ' supported, gAppendData is empty or Nothing, or the table already had rows. When
                ' none holds, no query is sent and cnt is not reassigned. Since cnt starts at 0,
                ' the memo then goes to the insert branch without checking for an existing row. Or
                ' evaluates all three operands, which costs nothing here because they are plain
                ' comparisons.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    SQLCount = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = :TxnID"
                    ' oConnOracle must already be open when this runs: ExecuteScalar on a closed
                    ' connection throws. Nothing in this method opens or closes the connection.
                    commandOracle = New OracleCommand(SQLCount, oConnOracle)
                    ' The `"" &` concatenation turns a Nothing TxnID into an empty string, so the
                    ' parameter always holds a String. An empty string binds as NULL in Oracle,
                    ' and TxnID = NULL matches no row, so such a memo counts 0.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", "" & rec.TxnID))
                    ' COUNT(*) always returns exactly one value. Two stored rows with the same
                    ' TxnID give 2, which still leads to the update branch, and the WHERE TxnID
                    ' clause then updates both rows.
                    cnt = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If
                ' Any positive count means the header already exists and is updated. 0 means it is
                ' inserted.
                If cnt > 0 Then
                    'It exists so update record, update all fields except the primary key.
                    SQLstatement = "UPDATE creditmemo Set "
                    ' A new command is built for every statement. commandOracle is shared by the
                    ' whole method and holds whichever command was built last.
                    commandOracle = New OracleCommand
                    ' ODP.NET binds parameters by position unless BindByName is set, and it is not
                    ' set here. Each Parameters.Add must therefore happen in the same order as its
                    ' placeholder is appended to SQLstatement, and the parameter names play no
                    ' part in the match. That is why TxnID is added last in this branch: its
                    ' placeholder sits in the WHERE clause at the very end of the text. Moving any
                    ' Add above or below a neighbour without moving its clause the same way binds
                    ' values to the wrong columns.
                    With commandOracle
                        ' The command was created on the line before, so its Parameters collection
                        ' is already empty here. The Adds below are therefore the only values this
                        ' update will bind, in the order they run.
                        .Parameters.Clear()
                        ' TimeCreated opens the SET list without a leading comma, and every later
                        ' clause brings its own. Example: a memo with TimeCreated, TxnNumber and
                        ' TxnID filled and everything else empty gives "UPDATE creditmemo Set
                        ' TimeCreated=:TimeCreated,TxnNumber=:TxnNumber WHERE TxnID=:TxnID". It
                        ' carries three parameters, added in exactly that order.
                        If rec.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture. Text it
                            ' cannot read throws FormatException, which the Catch below logs;
                            ' nothing is written for this memo and the loop moves on to the next
                            ' one.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
                            ' TimeCreated is the only SET clause with no comma in front of it. A
                            ' clause placed ahead of it would need the comma-free form, and this
                            ' one would then need a leading comma. The Replace further down
                            ' removes a comma only when it comes directly after "Set ".
                            SQLstatement &= "TimeCreated=:TimeCreated"
                        End If
                        ' TimeModified is converted the same way as TimeCreated. If this throws,
                        ' no part of the update is sent, not even the fields that converted before
                        ' it, because nothing reaches the database until ExecuteNonQuery runs.
                        If rec.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
                            SQLstatement &= ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence is bound as the text received, not parsed as a number. The
                        ' characters that came in are the ones sent.
                        If rec.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", rec.EditSequence))
                            SQLstatement &= ",EditSequence=:EditSequence"
                        End If
                        ' TxnNumber is bound as a String, so text such as "0042" reaches the
                        ' provider with its leading zeros. What the column keeps depends on its
                        ' type in the table.
                        If rec.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", rec.TxnNumber))
                            SQLstatement &= ",TxnNumber=:TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are tested separately, and the
                        ' same holds for every Ref pair below. An update can therefore change
                        ' CustomerRef_FullName and leave the stored CustomerRef_ListID as it was,
                        ' or the other way round.
                        If rec.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", rec.CustomerRef_ListID))
                            SQLstatement &= ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If rec.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", rec.CustomerRef_FullName))
                            SQLstatement &= ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", rec.ClassRef_ListID))
                            SQLstatement &= ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", rec.ClassRef_FullName))
                            SQLstatement &= ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If rec.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_ListID", rec.ARAccountRef_ListID))
                            SQLstatement &= ",ARAccountRef_ListID=:ARAccountRef_ListID"
                        End If
                        If rec.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_FullName", rec.ARAccountRef_FullName))
                            SQLstatement &= ",ARAccountRef_FullName=:ARAccountRef_FullName"
                        End If
                        If rec.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", rec.TemplateRef_ListID))
                            SQLstatement &= ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If
                        If rec.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", rec.TemplateRef_FullName))
                            SQLstatement &= ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If
                        ' TxnDate goes through Convert.ToDateTime like the time stamps. Text with
                        ' a date and no time part becomes midnight of that day.
                        If rec.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(rec.TxnDate)))
                            SQLstatement &= ",TxnDate=:TxnDate"
                        End If
                        ' RefNumber is bound as text with no conversion, so any characters are
                        ' accepted and the parse step cannot throw here.
                        If rec.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", rec.RefNumber))
                            SQLstatement &= ",RefNumber=:RefNumber"
                        End If
                        If rec.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(",BillAddress_Addr1", rec.BillAddress_Addr1))
                            SQLstatement &= ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If
                        If rec.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", rec.BillAddress_Addr2))
                            SQLstatement &= ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If
                        If rec.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", rec.BillAddress_Addr3))
                            SQLstatement &= ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If
                        If rec.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", rec.BillAddress_Addr4))
                            SQLstatement &= ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If
                        If rec.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", rec.BillAddress_Addr5))
                            SQLstatement &= ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If
                        If rec.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", rec.BillAddress_City))
                            SQLstatement &= ",BillAddress_City=:BillAddress_City"
                        End If
                        If rec.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", rec.BillAddress_State))
                            SQLstatement &= ",BillAddress_State=:BillAddress_State"
                        End If
                        If rec.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", rec.BillAddress_PostalCode))
                            SQLstatement &= ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If
                        If rec.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", rec.BillAddress_Country))
                            SQLstatement &= ",BillAddress_Country=:BillAddress_Country"
                        End If
                        If rec.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", rec.BillAddress_Note))
                            SQLstatement &= ",BillAddress_Note=:BillAddress_Note"
                        End If
                        ' The ship address block follows the bill address block column for column
                        ' and in the same order. Its parameters therefore come right after the
                        ' bill address parameters in the positional list.
                        If rec.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", rec.ShipAddress_Addr1))
                            SQLstatement &= ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        If rec.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", rec.ShipAddress_Addr2))
                            SQLstatement &= ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        If rec.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", rec.ShipAddress_Addr3))
                            SQLstatement &= ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        If rec.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", rec.ShipAddress_Addr4))
                            SQLstatement &= ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        If rec.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", rec.ShipAddress_Addr5))
                            SQLstatement &= ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        If rec.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", rec.ShipAddress_City))
                            SQLstatement &= ",ShipAddress_City=:ShipAddress_City"
                        End If
                        If rec.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", rec.ShipAddress_State))
                            SQLstatement &= ",ShipAddress_State=:ShipAddress_State"
                        End If
                        If rec.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", rec.ShipAddress_PostalCode))
                            SQLstatement &= ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        If rec.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", rec.ShipAddress_Country))
                            SQLstatement &= ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        If rec.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", rec.ShipAddress_Note))
                            SQLstatement &= ",ShipAddress_Note=:ShipAddress_Note"
                        End If
                        ' Flag fields such as IsPending are written as the text received, without
                        ' parsing. IsPrintItemsInGroup on line groups is the only value here
                        ' converted to Boolean first.
                        If rec.IsPending <> "" Then
                            .Parameters.Add(New OracleParameter("IsPending", rec.IsPending))
                            SQLstatement &= ",IsPending=:IsPending"
                        End If
                        ' PONumber is bound as text, like RefNumber, with no parsing.
                        If rec.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", rec.PONumber))
                            SQLstatement &= ",PONumber=:PONumber"
                        End If
                        If rec.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", rec.TermsRef_ListID))
                            SQLstatement &= ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If rec.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", rec.TermsRef_FullName))
                            SQLstatement &= ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        ' DueDate is converted with the current culture. An unreadable value
                        ' throws here, and the whole update for this memo is abandoned.
                        If rec.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(rec.DueDate)))
                            SQLstatement &= ",DueDate=:DueDate"
                        End If
                        If rec.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", rec.SalesRepRef_ListID))
                            SQLstatement &= ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If
                        If rec.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", rec.SalesRepRef_FullName))
                            SQLstatement &= ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If
                        If rec.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", rec.FOB))
                            SQLstatement &= ",FOB=:FOB"
                        End If
                        ' ShipDate follows the same rule as DueDate: converted with the current
                        ' culture, left out when empty.
                        If rec.ShipDate <> "" Then
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(rec.ShipDate)))
                            SQLstatement &= ",ShipDate=:ShipDate"
                        End If
                        If rec.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", rec.ShipMethodRef_ListID))
                            SQLstatement &= ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If
                        If rec.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", rec.ShipMethodRef_FullName))
                            SQLstatement &= ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If
                        If rec.Subtotal <> "" Then
                            ' Convert.ToDecimal also reads the text with the current culture.
                            ' Under a culture that uses "." as the decimal mark, "125.50" becomes
                            ' 125.50. Unreadable text throws and ends this memo the same way an
                            ' unreadable date does.
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(rec.Subtotal)))
                            SQLstatement &= ",Subtotal=:Subtotal"
                        End If
                        ' The sales tax item reference is written as the ListID and FullName
                        ' received. Neither is checked against another table here.
                        If rec.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", rec.ItemSalesTaxRef_ListID))
                            SQLstatement &= ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        If rec.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", rec.ItemSalesTaxRef_FullName))
                            SQLstatement &= ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        If rec.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as the number received, without scaling:
                            ' "7.5" is written as 7.5, not 0.075.
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(rec.SalesTaxPercentage)))
                            SQLstatement &= ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If
                        ' SalesTaxTotal is stored as received. Nothing here computes it from
                        ' Subtotal and SalesTaxPercentage, so a Subtotal of 100 with 7.5 percent
                        ' and a SalesTaxTotal of "8" stores 8.
                        If rec.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(rec.SalesTaxTotal)))
                            SQLstatement &= ",SalesTaxTotal=:SalesTaxTotal"
                        End If
                        ' TotalAmount is likewise taken from its own field and is not summed from
                        ' Subtotal and SalesTaxTotal.
                        If rec.TotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(rec.TotalAmount)))
                            SQLstatement &= ",TotalAmount=:TotalAmount"
                        End If
                        ' CreditRemaining is converted with Convert.ToDecimal, so a value with a
                        ' leading minus sign, such as "-10.00", is accepted and stored as
                        ' negative.
                        If rec.CreditRemaining <> "" Then
                            .Parameters.Add(New OracleParameter("CreditRemaining", Convert.ToDecimal(rec.CreditRemaining)))
                            SQLstatement &= ",CreditRemaining=:CreditRemaining"
                        End If
                        If rec.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", rec.CurrencyRef_ListID))
                            SQLstatement &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If rec.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", rec.CurrencyRef_FullName))
                            SQLstatement &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is stored as received. Nothing in this method multiplies
                        ' any amount by it, so CreditRemainingInHomeCurrency below comes from its
                        ' own field rather than being derived from this rate.
                        If rec.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(rec.ExchangeRate)))
                            SQLstatement &= ",ExchangeRate=:ExchangeRate"
                        End If
                        If rec.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(rec.CreditRemainingInHomeCurrency)))
                            SQLstatement &= ",CreditRemainingInHomeCurrency=:CreditRemainingInHomeCurrency"
                        End If
                        If rec.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", rec.Memo))
                            SQLstatement &= ",Memo=:Memo"
                        End If
                        If rec.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", rec.CustomerMsgRef_ListID))
                            SQLstatement &= ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If
                        If rec.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", rec.CustomerMsgRef_FullName))
                            SQLstatement &= ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If
                        ' A value such as "true" is bound as that four-character string, not as a
                        ' Boolean. The same holds for IsToBeEmailed and IsTaxIncluded.
                        If rec.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", rec.IsToBePrinted))
                            SQLstatement &= ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If rec.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", rec.IsToBeEmailed))
                            SQLstatement &= ",IsToBeEmailed=:IsToBeEmailed"
                        End If
                        If rec.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", rec.IsTaxIncluded))
                            SQLstatement &= ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        If rec.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", rec.CustSalesTaxCodeRef_ListID))
                            SQLstatement &= ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        End If
                        If rec.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", rec.CustSalesTaxCodeRef_FullName))
                            SQLstatement &= ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is bound as text with no conversion.
                        If rec.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", rec.Other))
                            SQLstatement &= ",Other=:Other"
                        End If
                        ' ExternalGUID is bound as text and is not parsed as a Guid, so any
                        ' non-empty text is accepted here.
                        If rec.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", rec.ExternalGUID))
                            SQLstatement &= ",ExternalGUID=:ExternalGUID"
                        End If

                        ' In the update, an empty custom field is left out of the SET list and
                        ' keeps its stored value.
                        If rec.CustomField1 <> "" Then
                            ' Each custom field adds its clause independently. Any subset of the
                            ' fifteen may appear, always in ascending number order, and each
                            ' present one takes the next position in the parameter list.
                            .Parameters.Add(New OracleParameter("CustomField1", rec.CustomField1))
                            SQLstatement &= ",CustomField1=:CustomField1"
                        End If
                        If rec.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", rec.CustomField2))
                            SQLstatement &= ",CustomField2=:CustomField2"
                        End If
                        If rec.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", rec.CustomField3))
                            SQLstatement &= ",CustomField3=:CustomField3"
                        End If
                        If rec.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", rec.CustomField4))
                            SQLstatement &= ",CustomField4=:CustomField4"
                        End If
                        If rec.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", rec.CustomField5))
                            SQLstatement &= ",CustomField5=:CustomField5"
                        End If
                        If rec.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", rec.CustomField6))
                            SQLstatement &= ",CustomField6=:CustomField6"
                        End If
                        If rec.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", rec.CustomField7))
                            SQLstatement &= ",CustomField7=:CustomField7"
                        End If
                        If rec.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", rec.CustomField8))
                            SQLstatement &= ",CustomField8=:CustomField8"
                        End If
                        If rec.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", rec.CustomField9))
                            SQLstatement &= ",CustomField9=:CustomField9"
                        End If
                        If rec.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", rec.CustomField10))
                            SQLstatement &= ",CustomField10=:CustomField10"
                        End If
                        If rec.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", rec.CustomField11))
                            SQLstatement &= ",CustomField11=:CustomField11"
                        End If
                        If rec.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", rec.CustomField12))
                            SQLstatement &= ",CustomField12=:CustomField12"
                        End If
                        If rec.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", rec.CustomField13))
                            SQLstatement &= ",CustomField13=:CustomField13"
                        End If
                        If rec.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", rec.CustomField14))
                            SQLstatement &= ",CustomField14=:CustomField14"
                        End If
                        If rec.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", rec.CustomField15))
                            SQLstatement &= ",CustomField15=:CustomField15"
                        End If
                        ' UserData is written only when present. An empty value leaves the stored
                        ' UserData unchanged on update and leaves the column out on insert.
                        If rec.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", rec.UserData))
                            SQLstatement &= ",UserData=:UserData"
                        End If
                        ' Without TimeCreated the SET list would start with a comma.
                        SQLstatement = SQLstatement.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")
                        ' The WHERE clause is appended last, so its parameter is added last to
                        ' keep the positional order. TxnID itself is never part of the SET list.
                        If rec.TxnID <> "" Then
                            ' Parameter positions for a memo with TimeCreated, TimeModified and
                            ' TxnID filled: 1 TimeCreated, 2 TimeModified, 3 TxnID. This matches
                            ' the three placeholders in the text read from left to right.
                            .Parameters.Add(New OracleParameter("TxnID", rec.TxnID))
                            SQLstatement &= " WHERE TxnID=:TxnID"
                        End If
                        ' Connection, type and text are set only once the whole statement and
                        ' every parameter are in place.
                        .Connection = oConnOracle
                        ' CommandType.Text makes the provider send CommandText as an SQL
                        ' statement, with the :name placeholders filled from Parameters.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned the finished string here. Changes made to
                        ' SQLstatement after this line do not reach the command.
                        .CommandText = SQLstatement
                    End With
                    'execute update sql command
                    commandOracle.ExecuteNonQuery()
                    ' Reached only when ExecuteNonQuery returns normally. On an exception, control
                    ' jumps to the Catch before the command is disposed.
                    commandOracle.Dispose()

                    ' Counts update statements that ran, not rows changed. The value returned by
                    ' ExecuteNonQuery is not examined, so an update that matched no row still adds
                    ' 1 here.
                    gRowsUpdated += 1
                Else
                    'Does not exist so insert record
                    SQLValues = ""
                    SQLInsert = ""
                    'Insert header record
                    SQLstatement = "INSERT INTO creditmemo ( "
                    ' A fresh command is built for the insert. The command from the count query
                    ' was disposed after its scalar was read.
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' The new command starts with no parameters, so the positional list for
                        ' the insert is built entirely by the Adds below.
                        .Parameters.Clear()
                        ' Only this first column is appended without a leading comma, and every
                        ' later one brings its own, so TxnID must stay first. Example: a memo with
                        ' only TxnID and RefNumber filled gives "INSERT INTO creditmemo (
                        ' TxnID,RefNumber,CustomField1,...,CustomField15 ) VALUES (
                        ' :TxnID,:RefNumber,:CustomField1,...,:CustomField15 )". That is 17
                        ' columns with 17 parameters, in that order.
                        If rec.TxnID <> "" Then
                            ' Inside this If the value is already non-empty. The concatenation
                            ' only fixes the parameter's value as a String.
                            .Parameters.Add(New OracleParameter("TxnID", "" _
                                                         & rec.TxnID))
                            ' TxnID and :TxnID carry no leading comma, matching the rule that this
                            ' column opens both lists.
                            SQLInsert &= "TxnID"
                            SQLValues &= ":TxnID"
                        End If
                        If rec.TimeCreated <> "" Then
                            ' TimeCreated goes in as a DateTime produced by Convert.ToDateTime.
                            ' Text it cannot read throws before any insert is sent for this memo.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
                            SQLInsert &= ",TimeCreated"
                            SQLValues &= ",:TimeCreated"
                        End If
                        If rec.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
                            SQLInsert &= ",TimeModified"
                            SQLValues &= ",:TimeModified"
                        End If
                        ' From this column on, every column name is appended with a comma in
                        ' front, and so is its placeholder in SQLValues.
                        If rec.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", rec.EditSequence))
                            SQLInsert &= ",EditSequence"
                            SQLValues &= ",:EditSequence"
                        End If
                        If rec.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", rec.TxnNumber))
                            SQLInsert &= ",TxnNumber"
                            SQLValues &= ",:TxnNumber"
                        End If
                        If rec.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", rec.CustomerRef_ListID))
                            SQLInsert &= ",CustomerRef_ListID"
                            SQLValues &= ",:CustomerRef_ListID"
                        End If
                        If rec.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", rec.CustomerRef_FullName))
                            SQLInsert &= ",CustomerRef_FullName"
                            SQLValues &= ",:CustomerRef_FullName"
                        End If
                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", rec.ClassRef_ListID))
                            SQLInsert &= ",ClassRef_ListID"
                            SQLValues &= ",:ClassRef_ListID"
                        End If
                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", rec.ClassRef_FullName))
                            SQLInsert &= ",ClassRef_FullName"
                            SQLValues &= ",:ClassRef_FullName"
                        End If
                        If rec.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_ListID", rec.ARAccountRef_ListID))
                            SQLInsert &= ",ARAccountRef_ListID"
                            SQLValues &= ",:ARAccountRef_ListID"
                        End If
                        If rec.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_FullName", rec.ARAccountRef_FullName))
                            SQLInsert &= ",ARAccountRef_FullName"
                            SQLValues &= ",:ARAccountRef_FullName"
                        End If
                        If rec.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", rec.TemplateRef_ListID))
                            SQLInsert &= ",TemplateRef_ListID"
                            SQLValues &= ",:TemplateRef_ListID"
                        End If
                        If rec.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", rec.TemplateRef_FullName))
                            SQLInsert &= ",TemplateRef_FullName"
                            SQLValues &= ",:TemplateRef_FullName"
                        End If
                        ' TxnDate is converted with the current culture, as in the update branch.
                        If rec.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(rec.TxnDate)))
                            SQLInsert &= ",TxnDate"
                            SQLValues &= ",:TxnDate"
                        End If
                        If rec.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", rec.RefNumber))
                            SQLInsert &= ",RefNumber"
                            SQLValues &= ",:RefNumber"
                        End If
                        If rec.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(",BillAddress_Addr1", rec.BillAddress_Addr1))
                            SQLInsert &= ",BillAddress_Addr1"
                            SQLValues &= ",:BillAddress_Addr1"
                        End If
                        If rec.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", rec.BillAddress_Addr2))
                            SQLInsert &= ",BillAddress_Addr2"
                            SQLValues &= ",:BillAddress_Addr2"
                        End If
                        If rec.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", rec.BillAddress_Addr3))
                            SQLInsert &= ",BillAddress_Addr3"
                            SQLValues &= ",:BillAddress_Addr3"
                        End If
                        If rec.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", rec.BillAddress_Addr4))
                            SQLInsert &= ",BillAddress_Addr4"
                            SQLValues &= ",:BillAddress_Addr4"
                        End If
                        If rec.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", rec.BillAddress_Addr5))
                            SQLInsert &= ",BillAddress_Addr5"
                            SQLValues &= ",:BillAddress_Addr5"
                        End If
                        If rec.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", rec.BillAddress_City))
                            SQLInsert &= ",BillAddress_City"
                            SQLValues &= ",:BillAddress_City"
                        End If
                        If rec.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", rec.BillAddress_State))
                            SQLInsert &= ",BillAddress_State"
                            SQLValues &= ",:BillAddress_State"
                        End If
                        If rec.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", rec.BillAddress_PostalCode))
                            SQLInsert &= ",BillAddress_PostalCode"
                            SQLValues &= ",:BillAddress_PostalCode"
                        End If
                        If rec.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", rec.BillAddress_Country))
                            SQLInsert &= ",BillAddress_Country"
                            SQLValues &= ",:BillAddress_Country"
                        End If
                        If rec.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", rec.BillAddress_Note))
                            SQLInsert &= ",BillAddress_Note"
                            SQLValues &= ",:BillAddress_Note"
                        End If
                        ' As in the update, the ship address columns come right after the bill
                        ' address columns, so their parameters follow in that order.
                        If rec.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", rec.ShipAddress_Addr1))
                            SQLInsert &= ",ShipAddress_Addr1"
                            SQLValues &= ",:ShipAddress_Addr1"
                        End If
                        If rec.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", rec.ShipAddress_Addr2))
                            SQLInsert &= ",ShipAddress_Addr2"
                            SQLValues &= ",:ShipAddress_Addr2"
                        End If
                        If rec.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", rec.ShipAddress_Addr3))
                            SQLInsert &= ",ShipAddress_Addr3"
                            SQLValues &= ",:ShipAddress_Addr3"
                        End If
                        If rec.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", rec.ShipAddress_Addr4))
                            SQLInsert &= ",ShipAddress_Addr4"
                            SQLValues &= ",:ShipAddress_Addr4"
                        End If
                        If rec.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", rec.ShipAddress_Addr5))
                            SQLInsert &= ",ShipAddress_Addr5"
                            SQLValues &= ",:ShipAddress_Addr5"
                        End If
                        If rec.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", rec.ShipAddress_City))
                            SQLInsert &= ",ShipAddress_City"
                            SQLValues &= ",:ShipAddress_City"
                        End If
                        If rec.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", rec.ShipAddress_State))
                            SQLInsert &= ",ShipAddress_State"
                            SQLValues &= ",:ShipAddress_State"
                        End If
                        If rec.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", rec.ShipAddress_PostalCode))
                            SQLInsert &= ",ShipAddress_PostalCode"
                            SQLValues &= ",:ShipAddress_PostalCode"
                        End If
                        If rec.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", rec.ShipAddress_Country))
                            SQLInsert &= ",ShipAddress_Country"
                            SQLValues &= ",:ShipAddress_Country"
                        End If
                        If rec.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", rec.ShipAddress_Note))
                            SQLInsert &= ",ShipAddress_Note"
                            SQLValues &= ",:ShipAddress_Note"
                        End If
                        ' IsPending is inserted as the text received, just as in the update
                        ' branch.
                        If rec.IsPending <> "" Then
                            .Parameters.Add(New OracleParameter("IsPending", rec.IsPending))
                            SQLInsert &= ",IsPending"
                            SQLValues &= ",:IsPending"
                        End If
                        If rec.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", rec.PONumber))
                            SQLInsert &= ",PONumber"
                            SQLValues &= ",:PONumber"
                        End If
                        If rec.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", rec.TermsRef_ListID))
                            SQLInsert &= ",TermsRef_ListID"
                            SQLValues &= ",:TermsRef_ListID"
                        End If
                        If rec.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", rec.TermsRef_FullName))
                            SQLInsert &= ",TermsRef_FullName"
                            SQLValues &= ",:TermsRef_FullName"
                        End If
                        If rec.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(rec.DueDate)))
                            SQLInsert &= ",DueDate"
                            SQLValues &= ",:DueDate"
                        End If
                        If rec.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", rec.SalesRepRef_ListID))
                            SQLInsert &= ",SalesRepRef_ListID"
                            SQLValues &= ",:SalesRepRef_ListID"
                        End If
                        If rec.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", rec.SalesRepRef_FullName))
                            SQLInsert &= ",SalesRepRef_FullName"
                            SQLValues &= ",:SalesRepRef_FullName"
                        End If
                        If rec.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", rec.FOB))
                            SQLInsert &= ",FOB"
                            SQLValues &= ",:FOB"
                        End If
                        If rec.ShipDate <> "" Then
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(rec.ShipDate)))
                            SQLInsert &= ",ShipDate"
                            SQLValues &= ",:ShipDate"
                        End If
                        If rec.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", rec.ShipMethodRef_ListID))
                            SQLInsert &= ",ShipMethodRef_ListID"
                            SQLValues &= ",:ShipMethodRef_ListID"
                        End If
                        If rec.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", rec.ShipMethodRef_FullName))
                            SQLInsert &= ",ShipMethodRef_FullName"
                            SQLValues &= ",:ShipMethodRef_FullName"
                        End If
                        ' Subtotal and the other amount columns are converted with
                        ' Convert.ToDecimal before being bound, so the insert sends numbers rather
                        ' than text for them.
                        If rec.Subtotal <> "" Then
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(rec.Subtotal)))
                            SQLInsert &= ",Subtotal"
                            SQLValues &= ",:Subtotal"
                        End If
                        If rec.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", rec.ItemSalesTaxRef_ListID))
                            SQLInsert &= ",ItemSalesTaxRef_ListID"
                            SQLValues &= ",:ItemSalesTaxRef_ListID"
                        End If
                        If rec.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", rec.ItemSalesTaxRef_FullName))
                            SQLInsert &= ",ItemSalesTaxRef_FullName"
                            SQLValues &= ",:ItemSalesTaxRef_FullName"
                        End If
                        If rec.SalesTaxPercentage <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(rec.SalesTaxPercentage)))
                            SQLInsert &= ",SalesTaxPercentage"
                            SQLValues &= ",:SalesTaxPercentage"
                        End If
                        If rec.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(rec.SalesTaxTotal)))
                            SQLInsert &= ",SalesTaxTotal"
                            SQLValues &= ",:SalesTaxTotal"
                        End If
                        ' TotalAmount is inserted as received and is not computed from the other
                        ' amounts.
                        If rec.TotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(rec.TotalAmount)))
                            SQLInsert &= ",TotalAmount"
                            SQLValues &= ",:TotalAmount"
                        End If
                        If rec.CreditRemaining <> "" Then
                            .Parameters.Add(New OracleParameter("CreditRemaining", Convert.ToDecimal(rec.CreditRemaining)))
                            SQLInsert &= ",CreditRemaining"
                            SQLValues &= ",:CreditRemaining"
                        End If
                        If rec.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", rec.CurrencyRef_ListID))
                            SQLInsert &= ",CurrencyRef_ListID"
                            SQLValues &= ",:CurrencyRef_ListID"
                        End If
                        If rec.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", rec.CurrencyRef_FullName))
                            SQLInsert &= ",CurrencyRef_FullName"
                            SQLValues &= ",:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is inserted as received. No amount in this insert is
                        ' derived from it.
                        If rec.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(rec.ExchangeRate)))
                            SQLInsert &= ",ExchangeRate"
                            SQLValues &= ",:ExchangeRate"
                        End If
                        If rec.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(rec.CreditRemainingInHomeCurrency)))
                            SQLInsert &= ",CreditRemainingInHomeCurrency"
                            SQLValues &= ",:CreditRemainingInHomeCurrency"
                        End If
                        If rec.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", rec.Memo))
                            SQLInsert &= ",Memo"
                            SQLValues &= ",:Memo"
                        End If
                        If rec.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", rec.CustomerMsgRef_ListID))
                            SQLInsert &= ",CustomerMsgRef_ListID"
                            SQLValues &= ",:CustomerMsgRef_ListID"
                        End If
                        If rec.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", rec.CustomerMsgRef_FullName))
                            SQLInsert &= ",CustomerMsgRef_FullName"
                            SQLValues &= ",:CustomerMsgRef_FullName"
                        End If
                        If rec.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", rec.IsToBePrinted))
                            SQLInsert &= ",IsToBePrinted"
                            SQLValues &= ",:IsToBePrinted"
                        End If
                        If rec.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", rec.IsToBeEmailed))
                            SQLInsert &= ",IsToBeEmailed"
                            SQLValues &= ",:IsToBeEmailed"
                        End If
                        If rec.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", rec.IsTaxIncluded))
                            SQLInsert &= ",IsTaxIncluded"
                            SQLValues &= ",:IsTaxIncluded"
                        End If
                        If rec.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", rec.CustSalesTaxCodeRef_ListID))
                            SQLInsert &= ",CustSalesTaxCodeRef_ListID"
                            SQLValues &= ",:CustSalesTaxCodeRef_ListID"
                        End If
                        If rec.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", rec.CustSalesTaxCodeRef_FullName))
                            SQLInsert &= ",CustSalesTaxCodeRef_FullName"
                            SQLValues &= ",:CustSalesTaxCodeRef_FullName"
                        End If
                        If rec.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", rec.Other))
                            SQLInsert &= ",Other"
                            SQLValues &= ",:Other"
                        End If
                        ' ExternalGUID is inserted as text with no Guid parsing.
                        If rec.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", rec.ExternalGUID))
                            SQLInsert &= ",ExternalGUID"
                            SQLValues &= ",:ExternalGUID"
                        End If

                        ' Unlike the fields above, every custom field is always part of the
                        ' insert. An empty one is bound to DBNull and written as NULL explicitly,
                        ' so a new row never takes a table default for these fifteen columns. The
                        ' update branch instead leaves empty custom fields out and keeps their
                        ' stored values.
                        If rec.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", rec.CustomField1))
                        Else
                            ' Convert.DBNull is the same object as DBNull.Value, which the
                            ' provider sends as SQL NULL. The column is therefore named in the
                            ' insert with a NULL value rather than left out.
                            .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                        End If
                        ' The column name and placeholder are appended outside the If. Each custom
                        ' field therefore adds exactly one column, one placeholder and one
                        ' parameter whichever branch ran, keeping the three lists equal in length
                        ' and order.
                        SQLInsert &= ",CustomField1"
                        SQLValues &= ",:CustomField1"
                        If rec.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", rec.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField2"
                        SQLValues &= ",:CustomField2"
                        If rec.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", rec.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField3"
                        SQLValues &= ",:CustomField3"
                        If rec.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", rec.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField4"
                        SQLValues &= ",:CustomField4"
                        If rec.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", rec.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField5"
                        SQLValues &= ",:CustomField5"
                        If rec.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", rec.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField6"
                        SQLValues &= ",:CustomField6"
                        If rec.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", rec.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField7"
                        SQLValues &= ",:CustomField7"
                        If rec.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", rec.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField8"
                        SQLValues &= ",:CustomField8"
                        If rec.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", rec.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField9"
                        SQLValues &= ",:CustomField9"
                        If rec.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", rec.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField10"
                        SQLValues &= ",:CustomField10"
                        If rec.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", rec.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField11"
                        SQLValues &= ",:CustomField11"
                        If rec.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", rec.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField12"
                        SQLValues &= ",:CustomField12"
                        If rec.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", rec.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField13"
                        SQLValues &= ",:CustomField13"
                        If rec.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", rec.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField14"
                        SQLValues &= ",:CustomField14"
                        If rec.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", rec.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                        End If
                        SQLInsert &= ",CustomField15"
                        SQLValues &= ",:CustomField15"

                        If rec.UserData <> "" Then
                            ' UserData is the last optional header column. An empty value adds
                            ' nothing, so the custom fields then end both lists.
                            .Parameters.Add(New OracleParameter("UserData", rec.UserData))
                            SQLInsert &= ",UserData"
                            SQLValues &= ",:UserData"
                        End If
                        ' The column list and the value list are joined only here. Both must have
                        ' as many entries as Parameters holds, and in the same order.
                        SQLstatement &= SQLInsert & " ) VALUES ( " & SQLValues & " )"
                        ' The connection is attached only now. The count query earlier used the
                        ' same oConnOracle, which must still be open at this point.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' CommandText receives the finished insert, joined on the line above.
                        .CommandText = SQLstatement
                    End With
                    'execute update sql command
                    commandOracle.ExecuteNonQuery()
                    ' Reached only after a normal return from ExecuteNonQuery. If it throws, the
                    ' Catch disposes the command instead.
                    commandOracle.Dispose()

                    ' Counts insert statements that completed, one per memo.
                    gRowsAdded += 1
                End If
                'update count added and count total
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These totals are added only after the header write succeeds. A memo whose header
                ' failed contributes nothing to them, although its children are still written by
                ' the passes below. The child passes report progress against these totals.
                LineCount += rec.linkedTxnList.Count
                ' These Count reads sit inside the Try. If any of the three lists is Nothing, the
                ' exception comes after the header was written and counted in gRowsAdded or
                ' gRowsUpdated. The Catch then logs the memo as failed, and the remaining totals
                ' miss it.
                LineRetCount += rec.creditMemoLineRetList.Count
                ' LineGroupCount counts group rows only. The lines nested in each group are not
                ' included in any of these totals.
                LineGroupCount += rec.creditMemoLineGroupRetList.Count
            Catch ex As Exception
                ' The logged statement holds only placeholders, never the bound values, so it
                ' shows which columns were involved but not their data. If a date or number
                ' conversion threw in the update branch, the text ends at the last field that
                ' converted, because each Add runs before its clause is appended. In the insert
                ' branch the text is still just "INSERT INTO creditmemo ( " at that point, since
                ' the column list is joined in only at the end. If the count query itself failed,
                ' the text is empty.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & rec.TxnID & ". " & SQLstatement & " " & ex.Message, gMyName, False)
                ' NewError receives TableNameQB and the exception message. The statement text
                ' appears only in the log entry above.
                Call NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                ' The failed memo is skipped and the loop continues with the next one. Its header
                ' counters are left unchanged.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' Continue For is the last statement in the loop body, so the next memo would
                ' start even without it. Its effect is to make that jump explicit after the failed
                ' memo's cleanup.
                Continue For
            End Try
        Next rec
        'Populate child tables
        If gSupportSubTablesPopulate Then
            ' This pass begins only after the header pass has visited every memo. By then each
            ' header is either written or its failure logged.
            For Each rec As CreditMemo In _creditMemoList
                ' A memo whose list is empty skips both the delete and the inserts, so linked
                ' transactions stored earlier for it stay in the table. This Count is read outside
                ' the Try, so a Nothing list here ends the whole method with an exception instead
                ' of being logged. The cancel check also sits inside this If, so memos without
                ' linked transactions never look at gCancel.
                If rec.linkedTxnList.Count > 0 Then
                    ' Each memo gets its own Try, so an exception ends only that memo's linked
                    ' transactions and the pass moves on.
                    Try
                        ' Checked once per memo, only for memos that have linked transactions.
                        ' Exit Sub skips the rest of this pass and both later passes. A memo's
                        ' rows are either all attempted or not started at all.
                        If gCancel Then
                            ' CancelEvent reaches its handlers before the method returns. Header
                            ' rows and any child rows already written stay in the table.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Runs before any insert for this memo, so the rows written below replace
                        ' the memo's stored linked transactions rather than adding to them. If one
                        ' of the inserts then throws, the Catch ends this memo at that row. The
                        ' old rows are then already gone, and only the rows written before the
                        ' failure are in the table.
                        DeleteChildRecordFromDB("linkedtxnret", rec.TxnID)
                        ' Announces the table before its rows. The matching empty ChildTableEvent
                        ' comes after the loop and is not raised when a row fails.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' The status text names the table being written. It is raised after
                        ' ChildTableEvent and before the first row.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' recCnt restarts at 1 for every memo. It counts rows within the current
                        ' memo only.
                        recCnt = 0
                        ' Linked transactions are written in list order, one insert statement per
                        ' item.
                        For Each rec2 As LinkedTxn In rec.linkedTxnList
                            ' Incremented before the event, so the first row reports 1, the second
                            ' 2, and so on up to the list's Count.
                            recCnt += 1
                            ' The second value is the LineCount total of the whole list.
                            RaiseEvent ChildRecordEvent(recCnt, LineCount)
                            ' Both lists are cleared for every row. Without this, the previous
                            ' row's columns and placeholders would carry over into this statement.
                            SQLValues = ""
                            SQLInsert = ""
                            ' Rebuilt per row, so a failure logs the statement for the row that
                            ' failed.
                            SQLstatement = "INSERT INTO linkedtxnret ( "
                            ' A new command per row. The previous row's command was disposed right
                            ' after its insert ran.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' This is the linked transaction's own TxnID, not the memo's, and
                                ' it opens the column list without a comma.
                                If rec2.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", "" _
                                                            & rec2.TxnID))
                                    ' Opens the column list with no comma, just as TxnID does in
                                    ' the header insert.
                                    SQLInsert &= "TxnID"
                                    SQLValues &= ":TxnID"
                                End If
                                If rec2.TxnType <> "" Then
                                    ' TxnType is bound as the text received.
                                    .Parameters.Add(New OracleParameter("TxnType", rec2.TxnType))
                                    SQLInsert &= ",TxnType"
                                    SQLValues &= ",:TxnType"
                                End If
                                If rec2.TxnDate <> "" Then
                                    ' TxnDate is converted with the current culture. Text it
                                    ' cannot read throws and ends this memo's linked transactions
                                    ' at this row.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(rec2.TxnDate)))
                                    SQLInsert &= ",TxnDate"
                                    SQLValues &= ",:TxnDate"
                                End If
                                If rec2.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", rec2.RefNumber))
                                    SQLInsert &= ",RefNumber"
                                    SQLValues &= ",:RefNumber"
                                End If
                                If rec2.LinkType <> "" Then
                                    ' LinkType is bound as text with no conversion.
                                    .Parameters.Add(New OracleParameter("LinkType", rec2.LinkType))
                                    SQLInsert &= ",LinkType"
                                    SQLValues &= ",:LinkType"
                                End If
                                If rec2.Amount <> "" Then
                                    ' Amount is converted to Decimal with the current culture.
                                    ' Text that does not convert throws and ends this memo's
                                    ' linked transactions at this row.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(rec2.Amount)))
                                    SQLInsert &= ",Amount"
                                    SQLValues &= ",:Amount"
                                End If
                                ' The parent key is taken from the child record itself, not from
                                ' rec.TxnID. It is left out of the insert when empty.
                                If rec2.PARENT_IDKEY <> "" Then
                                    ' The value comes from rec2 itself. Nothing here compares it
                                    ' with the memo's TxnID.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", rec2.PARENT_IDKEY))
                                    SQLInsert &= ",PARENT_IDKEY"
                                    SQLValues &= ",:PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number and leaves the column out.
                                ' Any other value, including 0, is sent as its decimal text, for
                                ' example 3 as "3".
                                If rec2.SeqNum <> -1 Then
                                    ' SeqNum is passed as a String, so the provider receives its
                                    ' digits as text, for example "3" for 3.
                                    .Parameters.Add(New OracleParameter("SeqNum", rec2.SeqNum.ToString))
                                    SQLInsert &= ",SeqNum"
                                    SQLValues &= ",:SeqNum"
                                End If

                                ' Example: a linked transaction with only TxnID, TxnType and
                                ' Amount filled gives "INSERT INTO linkedtxnret (
                                ' TxnID,TxnType,Amount ) VALUES ( :TxnID,:TxnType,:Amount )".
                                SQLstatement &= SQLInsert & " ) VALUES ( " & SQLValues & " )"
                                ' The same open oConnOracle serves every statement in the method.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' CommandText gets the finished insert for this one linked
                                ' transaction.
                                .CommandText = SQLstatement
                            End With
                            'execute update sql command
                            commandOracle.ExecuteNonQuery()
                            ' Disposed only when the insert returned normally. On an exception the
                            ' Catch disposes it.
                            commandOracle.Dispose()
                        Next
                        ' Raised only after every linked transaction of this memo has been
                        ' written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure stops the remaining linked transactions of this memo only. The
                        ' pass then continues with the next memo.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log names the memo's TxnID, not the linked transaction's.
                        ' SQLstatement holds the text of the child insert that was being built
                        ' when the failure happened.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & rec.TxnID & ". " & SQLstatement & " " & ex.Message, gMyName, False)
                        ' The same message text is passed to NewError as in the header pass, so
                        ' entries from the different passes are told apart by the log line, not by
                        ' this call.
                        Call NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next rec

            ' Second child pass: lines attached directly to each memo.
            For Each rec As CreditMemo In _creditMemoList
                ' As with linked transactions, a memo with no lines keeps its stored lines, and a
                ' Nothing list here ends the method with an exception.
                If rec.creditMemoLineRetList.Count > 0 Then
                    ' One Try per memo, so a failure stops only this memo's lines.
                    Try
                        ' Checked once per memo that has lines. Memos with an empty line list
                        ' never look at gCancel in this pass.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Clears this memo's stored lines before any of them is inserted. A
                        ' failure part way through leaves only the lines written before it.
                        DeleteChildRecordFromDB("creditmemolineret", rec.TxnID)
                        ' Announces the line table. The closing empty ChildTableEvent is raised
                        ' after the loop, and only if every line succeeds.
                        RaiseEvent ChildTableEvent("CreditMemoLineRet")
                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")
                        ' Reset for each memo, so numbering in ChildRecordEvent restarts at 1.
                        recCnt = 0
                        ' Lines are inserted in list order.
                        For Each rec2 As CreditMemoLineRet In rec.creditMemoLineRetList
                            recCnt += 1
                            ' The second value is the LineRetCount total of the whole list.
                            RaiseEvent ChildRecordEvent(recCnt, LineRetCount)
                            ' Both lists are cleared for every line, so no column from the
                            ' previous line carries over.
                            SQLValues = ""
                            SQLInsert = ""
                            ' Rebuilt for every line. A failure therefore logs the text for the
                            ' line that failed.
                            SQLstatement = "INSERT INTO creditmemolineret ( "
                            ' A fresh command per line, disposed after its insert runs.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID opens the column list without a comma, so it must stay
                                ' first.
                                If rec2.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", "" _
                                                            & rec2.TxnLineID))
                                    ' TxnLineID opens the column list with no comma in front.
                                    SQLInsert &= "TxnLineID"
                                    SQLValues &= ":TxnLineID"
                                End If
                                ' ItemRef_ListID and ItemRef_FullName are tested and written
                                ' independently.
                                If rec2.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", rec2.ItemRef_ListID))
                                    SQLInsert &= ",ItemRef_ListID"
                                    SQLValues &= ",:ItemRef_ListID"
                                End If
                                If rec2.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", rec2.ItemRef_FullName))
                                    SQLInsert &= ",ItemRef_FullName"
                                    SQLValues &= ",:ItemRef_FullName"
                                End If
                                ' The Desc property is written to the column Description. DESC is
                                ' a reserved word in SQL.
                                If rec2.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", rec2.Desc))
                                    SQLInsert &= ",Description"
                                    SQLValues &= ",:Description"
                                End If
                                If rec2.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount are all
                                    ' converted with Convert.ToDecimal. For example, "2.5" becomes
                                    ' 2.5, and a leading minus sign is accepted.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(rec2.Quantity)))
                                    SQLInsert &= ",Quantity"
                                    SQLValues &= ",:Quantity"
                                End If
                                ' UnitOfMeasure is bound as text.
                                If rec2.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", rec2.UnitOfMeasure))
                                    SQLInsert &= ",UnitOfMeasure"
                                    SQLValues &= ",:UnitOfMeasure"
                                End If
                                ' The override UOM set reference is written as the ListID and
                                ' FullName received, each tested on its own.
                                If rec2.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", rec2.OverrideUOMSetRef_ListID))
                                    SQLInsert &= ",OverrideUOMSetRef_ListID"
                                    SQLValues &= ",:OverrideUOMSetRef_ListID"
                                End If
                                If rec2.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", rec2.OverrideUOMSetRef_FullName))
                                    SQLInsert &= ",OverrideUOMSetRef_FullName"
                                    SQLValues &= ",:OverrideUOMSetRef_FullName"
                                End If
                                ' Rate is converted with Convert.ToDecimal and the current
                                ' culture.
                                If rec2.Rate <> "" Then
                                    .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(rec2.Rate)))
                                    SQLInsert &= ",Rate"
                                    SQLValues &= ",:Rate"
                                End If
                                ' RatePercent is stored as the number received, without scaling:
                                ' "15" is stored as 15.
                                If rec2.RatePercent <> "" Then
                                    .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(rec2.RatePercent)))
                                    SQLInsert &= ",RatePercent"
                                    SQLValues &= ",:RatePercent"
                                End If
                                If rec2.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", rec2.ClassRef_ListID))
                                    SQLInsert &= ",ClassRef_ListID"
                                    SQLValues &= ",:ClassRef_ListID"
                                End If
                                If rec2.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", rec2.ClassRef_FullName))
                                    SQLInsert &= ",ClassRef_FullName"
                                    SQLValues &= ",:ClassRef_FullName"
                                End If
                                ' Amount is not derived from Quantity and Rate. A line with
                                ' Quantity "2", Rate "10" and Amount "25" stores 25.
                                If rec2.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(rec2.Amount)))
                                    SQLInsert &= ",Amount"
                                    SQLValues &= ",:Amount"
                                End If
                                ' TaxAmount is taken from its own field and is not computed here.
                                If rec2.TaxAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(rec2.TaxAmount)))
                                    SQLInsert &= ",TaxAmount"
                                    SQLValues &= ",:TaxAmount"
                                End If
                                ' The inventory site and site location references are written
                                ' independently, each as ListID and FullName.
                                If rec2.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", rec2.InvSiteRef_ListID))
                                    SQLInsert &= ",InvSiteRef_ListID"
                                    SQLValues &= ",:InvSiteRef_ListID"
                                End If
                                If rec2.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", rec2.InvSiteRef_FullName))
                                    SQLInsert &= ",InvSiteRef_FullName"
                                    SQLValues &= ",:InvSiteRef_FullName"
                                End If
                                If rec2.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", rec2.InvSiteLocRef_ListID))
                                    SQLInsert &= ",InvSiteLocRef_ListID"
                                    SQLValues &= ",:InvSiteLocRef_ListID"
                                End If
                                If rec2.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", rec2.InvSiteLocRef_FullName))
                                    SQLInsert &= ",InvSiteLocRef_FullName"
                                    SQLValues &= ",:InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are bound as text with no conversion.
                                If rec2.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", rec2.SerialNumber))
                                    SQLInsert &= ",SerialNumber"
                                    SQLValues &= ",:SerialNumber"
                                End If
                                If rec2.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", rec2.LotNumber))
                                    SQLInsert &= ",LotNumber"
                                    SQLValues &= ",:LotNumber"
                                End If
                                ' ServiceDate is converted with the current culture. Unreadable
                                ' text throws and ends this memo's lines at this row.
                                If rec2.ServiceDate <> "" Then
                                    .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(rec2.ServiceDate)))
                                    SQLInsert &= ",ServiceDate"
                                    SQLValues &= ",:ServiceDate"
                                End If
                                If rec2.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", rec2.SalesTaxCodeRef_ListID))
                                    SQLInsert &= ",SalesTaxCodeRef_ListID"
                                    SQLValues &= ",:SalesTaxCodeRef_ListID"
                                End If
                                If rec2.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", rec2.SalesTaxCodeRef_FullName))
                                    SQLInsert &= ",SalesTaxCodeRef_FullName"
                                    SQLValues &= ",:SalesTaxCodeRef_FullName"
                                End If
                                ' IsTaxable is written as the text received, without parsing.
                                If rec2.IsTaxable <> "" Then
                                    .Parameters.Add(New OracleParameter("IsTaxable", rec2.IsTaxable))
                                    SQLInsert &= ",IsTaxable"
                                    SQLValues &= ",:IsTaxable"
                                End If
                                ' Other1 and Other2 are bound as the text received.
                                If rec2.Other1 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other1", rec2.Other1))
                                    SQLInsert &= ",Other1"
                                    SQLValues &= ",:Other1"
                                End If
                                If rec2.Other2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other2", rec2.Other2))
                                    SQLInsert &= ",Other2"
                                    SQLValues &= ",:Other2"
                                End If
                                ' The CCTII_ and CCTRI_ fields are written as the text received.
                                ' Of these, only CCTRI_TxnAuthorizationTime is parsed, as a date.
                                If rec2.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", rec2.CCTII_CreditCardNumber))
                                    SQLInsert &= ",CCTII_CreditCardNumber"
                                    SQLValues &= ",:CCTII_CreditCardNumber"
                                End If
                                ' ExpirationMonth and ExpirationYear are bound as text. A value
                                ' such as "7" is sent as the string "7", not as a number.
                                If rec2.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", rec2.CCTII_ExpirationMonth))
                                    SQLInsert &= ",CCTII_ExpirationMonth"
                                    SQLValues &= ",:CCTII_ExpirationMonth"
                                End If
                                If rec2.CCTII_ExpirationYear <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", rec2.CCTII_ExpirationYear))
                                    SQLInsert &= ",CCTII_ExpirationYear"
                                    SQLValues &= ",:CCTII_ExpirationYear"
                                End If
                                If rec2.CCTII_NameOnCard <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_NameOnCard", rec2.CCTII_NameOnCard))
                                    SQLInsert &= ",CCTII_NameOnCard"
                                    SQLValues &= ",:CCTII_NameOnCard"
                                End If
                                If rec2.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", rec2.CCTII_CreditCardAddress))
                                    SQLInsert &= ",CCTII_CreditCardAddress"
                                    SQLValues &= ",:CCTII_CreditCardAddress"
                                End If
                                If rec2.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", rec2.CCTII_CreditCardPostalCode))
                                    SQLInsert &= ",CCTII_CreditCardPostalCode"
                                    SQLValues &= ",:CCTII_CreditCardPostalCode"
                                End If
                                If rec2.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", rec2.CCTII_CommercialCardCode))
                                    SQLInsert &= ",CCTII_CommercialCardCode"
                                    SQLValues &= ",:CCTII_CommercialCardCode"
                                End If
                                If rec2.CCTII_TransactionMode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_TransactionMode", rec2.CCTII_TransactionMode))
                                    SQLInsert &= ",CCTII_TransactionMode"
                                    SQLValues &= ",:CCTII_TransactionMode"
                                End If
                                If rec2.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", rec2.CCTII_CreditCardTxnType))
                                    SQLInsert &= ",CCTII_CreditCardTxnType"
                                    SQLValues &= ",:CCTII_CreditCardTxnType"
                                End If
                                If rec2.CCTRI_ResultCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ResultCode", rec2.CCTRI_ResultCode))
                                    SQLInsert &= ",CCTRI_ResultCode"
                                    SQLValues &= ",:CCTRI_ResultCode"
                                End If
                                If rec2.CCTRI_ResultMessage <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", rec2.CCTRI_ResultMessage))
                                    SQLInsert &= ",CCTRI_ResultMessage"
                                    SQLValues &= ",:CCTRI_ResultMessage"
                                End If
                                If rec2.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", rec2.CCTRI_CreditCardTransID))
                                    SQLInsert &= ",CCTRI_CreditCardTransID"
                                    SQLValues &= ",:CCTRI_CreditCardTransID"
                                End If
                                If rec2.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", rec2.CCTRI_MerchantAccountNumber))
                                    SQLInsert &= ",CCTRI_MerchantAccountNumber"
                                    SQLValues &= ",:CCTRI_MerchantAccountNumber"
                                End If
                                If rec2.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", rec2.CCTRI_AuthorizationCode))
                                    SQLInsert &= ",CCTRI_AuthorizationCode"
                                    SQLValues &= ",:CCTRI_AuthorizationCode"
                                End If
                                If rec2.CCTRI_AVSStreet <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", rec2.CCTRI_AVSStreet))
                                    SQLInsert &= ",CCTRI_AVSStreet"
                                    SQLValues &= ",:CCTRI_AVSStreet"
                                End If
                                If rec2.CCTRI_AVSZip <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_AVSZip", rec2.CCTRI_AVSZip))
                                    SQLInsert &= ",CCTRI_AVSZip"
                                    SQLValues &= ",:CCTRI_AVSZip"
                                End If
                                If rec2.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", rec2.CCTRI_CardSecurityCodeMatch))
                                    SQLInsert &= ",CCTRI_CardSecurityCodeMatch"
                                    SQLValues &= ",:CCTRI_CardSecurityCodeMatch"
                                End If
                                If rec2.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", rec2.CCTRI_ReconBatchID))
                                    SQLInsert &= ",CCTRI_ReconBatchID"
                                    SQLValues &= ",:CCTRI_ReconBatchID"
                                End If
                                If rec2.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", rec2.CCTRI_PaymentGroupingCode))
                                    SQLInsert &= ",CCTRI_PaymentGroupingCode"
                                    SQLValues &= ",:CCTRI_PaymentGroupingCode"
                                End If
                                If rec2.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", rec2.CCTRI_PaymentStatus))
                                    SQLInsert &= ",CCTRI_PaymentStatus"
                                    SQLValues &= ",:CCTRI_PaymentStatus"
                                End If
                                If rec2.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' Parsed with the current culture. Text that does not parse
                                    ' throws and ends this memo's lines at this row.
                                    .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(rec2.CCTRI_TxnAuthorizationTime)))
                                    SQLInsert &= ",CCTRI_TxnAuthorizationTime"
                                    SQLValues &= ",:CCTRI_TxnAuthorizationTime"
                                End If
                                ' The authorization stamp is bound as text, unlike the
                                ' authorization time just above, which is parsed as a date.
                                If rec2.CCTRI_TxnAuthorizationStamp <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", rec2.CCTRI_TxnAuthorizationStamp))
                                    SQLInsert &= ",CCTRI_TxnAuthorizationStamp"
                                    SQLValues &= ",:CCTRI_TxnAuthorizationStamp"
                                End If
                                If rec2.CCTRI_ClientTransID <> "" Then
                                    .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", rec2.CCTRI_ClientTransID))
                                    SQLInsert &= ",CCTRI_ClientTransID"
                                    SQLValues &= ",:CCTRI_ClientTransID"
                                End If
                                ' As in the header insert, all fifteen custom fields are always
                                ' listed, with DBNull standing for an empty value.
                                If rec2.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", rec2.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField1"
                                SQLValues &= ",:CustomField1"
                                If rec2.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", rec2.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField2"
                                SQLValues &= ",:CustomField2"
                                If rec2.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", rec2.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField3"
                                SQLValues &= ",:CustomField3"
                                If rec2.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", rec2.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField4"
                                SQLValues &= ",:CustomField4"
                                If rec2.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", rec2.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField5"
                                SQLValues &= ",:CustomField5"
                                If rec2.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", rec2.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField6"
                                SQLValues &= ",:CustomField6"
                                If rec2.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", rec2.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField7"
                                SQLValues &= ",:CustomField7"
                                If rec2.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", rec2.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField8"
                                SQLValues &= ",:CustomField8"
                                If rec2.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", rec2.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField9"
                                SQLValues &= ",:CustomField9"
                                If rec2.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", rec2.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField10"
                                SQLValues &= ",:CustomField10"
                                If rec2.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", rec2.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField11"
                                SQLValues &= ",:CustomField11"
                                If rec2.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", rec2.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField12"
                                SQLValues &= ",:CustomField12"
                                If rec2.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", rec2.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField13"
                                SQLValues &= ",:CustomField13"
                                If rec2.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", rec2.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField14"
                                SQLValues &= ",:CustomField14"
                                If rec2.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", rec2.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField15"
                                SQLValues &= ",:CustomField15"
                                ' PARENT_IDKEY comes from the line record itself and is left out
                                ' when empty.
                                If rec2.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", rec2.PARENT_IDKEY))
                                    SQLInsert &= ",PARENT_IDKEY"
                                    SQLValues &= ",:PARENT_IDKEY"
                                End If
                                ' Written only when the line carries a group parent key of its
                                ' own. An empty value leaves the column out.
                                If rec2.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", rec2.GroupPARENT_IDKEY))
                                    SQLInsert &= ",GroupPARENT_IDKEY"
                                    SQLValues &= ",:GroupPARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out. Any other value is sent as its decimal
                                ' text.
                                If rec2.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", rec2.SeqNum.ToString))
                                    SQLInsert &= ",SeqNum"
                                    SQLValues &= ",:SeqNum"
                                End If

                                ' Column list and value list must match Parameters in count and
                                ' order.
                                SQLstatement &= SQLInsert & " ) VALUES ( " & SQLValues & " )"
                                ' The line inserts share oConnOracle with every other statement in
                                ' the method.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' CommandText receives the finished insert for this one line.
                                .CommandText = SQLstatement
                            End With
                            'execute update sql command
                            commandOracle.ExecuteNonQuery()
                            ' Reached only after a normal return from ExecuteNonQuery.
                            commandOracle.Dispose()
                        Next
                        ' Signals the end of the line table for this memo. It is not raised when a
                        ' line fails.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure stops the remaining lines of this memo only. The pass
                        ' continues with the next memo.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log names the memo's TxnID together with the insert text of the line
                        ' that failed.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & rec.TxnID & ". " & SQLstatement & " " & ex.Message, gMyName, False)
                        Call NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next rec

            ' Third child pass: line groups, each followed by its own nested lines.
            For Each rec As CreditMemo In _creditMemoList
                ' A memo with no line groups keeps its stored groups, and neither the group delete
                ' nor the nested-line delete runs for it.
                If rec.creditMemoLineGroupRetList.Count > 0 Then
                    ' One Try per memo covers both the group rows and their nested lines.
                    Try
                        ' Checked once per memo that has groups. Groups and nested lines inside
                        ' the memo have no check of their own.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Clears this memo's stored groups by memo TxnID. The nested lines of
                        ' those groups are cleared separately, group by group, after each group
                        ' row is inserted.
                        DeleteChildRecordFromDB("creditmemolinegroupret", rec.TxnID)
                        ' Announces the group table. Nested lines are written under this same
                        ' announcement, with no ChildTableEvent of their own.
                        RaiseEvent ChildTableEvent("CreditMemoLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")
                        ' Reset per memo, so group numbering in ChildRecordEvent restarts at 1.
                        recCnt = 0
                        ' Groups are handled in list order. Each group row is inserted before its
                        ' nested lines.
                        For Each rec2 As CreditMemoLineGroupRet In rec.creditMemoLineGroupRetList
                            recCnt += 1
                            ' Progress counts group rows only. Nested lines are not reported.
                            RaiseEvent ChildRecordEvent(recCnt, LineGroupCount)
                            ' Cleared for every group, so no column from the previous group or its
                            ' nested lines carries over.
                            SQLValues = ""
                            SQLInsert = ""
                            ' Rebuilt for every group row. A failure here logs the group's insert
                            ' text.
                            SQLstatement = "INSERT INTO creditmemolinegroupret ( "
                            ' A fresh command per group row.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The group's TxnLineID opens the column list and is also the key
                                ' used below to clear and rewrite the group's nested lines.
                                If rec2.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", "" _
                                                            & rec2.TxnLineID))
                                    SQLInsert &= "TxnLineID"
                                    SQLValues &= ":TxnLineID"
                                End If
                                ' ItemGroupRef_ListID and ItemGroupRef_FullName are tested and
                                ' written independently.
                                If rec2.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", rec2.ItemGroupRef_ListID))
                                    SQLInsert &= ",ItemGroupRef_ListID"
                                    SQLValues &= ",:ItemGroupRef_ListID"
                                End If
                                If rec2.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", rec2.ItemGroupRef_FullName))
                                    SQLInsert &= ",ItemGroupRef_FullName"
                                    SQLValues &= ",:ItemGroupRef_FullName"
                                End If
                                ' As for lines, Desc is written to the Description column.
                                If rec2.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", rec2.Desc))
                                    SQLInsert &= ",Description"
                                    SQLValues &= ",:Description"
                                End If
                                ' Quantity is converted with Convert.ToDecimal and the current
                                ' culture.
                                If rec2.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(rec2.Quantity)))
                                    SQLInsert &= ",Quantity"
                                    SQLValues &= ",:Quantity"
                                End If
                                If rec2.IsPrintItemsInGroup <> "" Then
                                    ' Convert.ToBoolean accepts only "true" or "false", in any
                                    ' letter case and with surrounding spaces allowed. "True"
                                    ' becomes True, while "1" or "Y" throws and ends this memo's
                                    ' groups at this row.
                                    .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", Convert.ToBoolean(rec2.IsPrintItemsInGroup)))
                                    SQLInsert &= ",IsPrintItemsInGroup"
                                    SQLValues &= ",:IsPrintItemsInGroup"
                                End If
                                ' The group's TotalAmount is stored as received. It is not summed
                                ' from the amounts of its nested lines.
                                If rec2.TotalAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(rec2.TotalAmount)))
                                    SQLInsert &= ",TotalAmount"
                                    SQLValues &= ",:TotalAmount"
                                End If
                                ' ServiceDate is converted with the current culture. Unreadable
                                ' text throws and ends this memo's groups at this row.
                                If rec2.ServiceDate <> "" Then
                                    .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(rec2.ServiceDate)))
                                    SQLInsert &= ",ServiceDate"
                                    SQLValues &= ",:ServiceDate"
                                End If
                                If rec2.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", rec2.OverrideUOMSetRef_ListID))
                                    SQLInsert &= ",OverrideUOMSetRef_ListID"
                                    SQLValues &= ",:OverrideUOMSetRef_ListID"
                                End If
                                If rec2.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", rec2.OverrideUOMSetRef_FullName))
                                    SQLInsert &= ",OverrideUOMSetRef_FullName"
                                    SQLValues &= ",:OverrideUOMSetRef_FullName"
                                End If
                                ' UnitOfMeasure is bound as text.
                                If rec2.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", rec2.UnitOfMeasure))
                                    SQLInsert &= ",UnitOfMeasure"
                                    SQLValues &= ",:UnitOfMeasure"
                                End If
                                ' As in the header and line inserts, each of the fifteen custom
                                ' fields adds exactly one column, one placeholder and one
                                ' parameter, with DBNull standing for an empty value.
                                If rec2.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", rec2.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField1"
                                SQLValues &= ",:CustomField1"
                                If rec2.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", rec2.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField2"
                                SQLValues &= ",:CustomField2"
                                If rec2.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", rec2.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField3"
                                SQLValues &= ",:CustomField3"
                                If rec2.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", rec2.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField4"
                                SQLValues &= ",:CustomField4"
                                If rec2.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", rec2.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField5"
                                SQLValues &= ",:CustomField5"
                                If rec2.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", rec2.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField6"
                                SQLValues &= ",:CustomField6"
                                If rec2.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", rec2.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField7"
                                SQLValues &= ",:CustomField7"
                                If rec2.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", rec2.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField8"
                                SQLValues &= ",:CustomField8"
                                If rec2.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", rec2.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField9"
                                SQLValues &= ",:CustomField9"
                                If rec2.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", rec2.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField10"
                                SQLValues &= ",:CustomField10"
                                If rec2.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", rec2.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField11"
                                SQLValues &= ",:CustomField11"
                                If rec2.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", rec2.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField12"
                                SQLValues &= ",:CustomField12"
                                If rec2.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", rec2.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField13"
                                SQLValues &= ",:CustomField13"
                                If rec2.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", rec2.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                SQLInsert &= ",CustomField14"
                                SQLValues &= ",:CustomField14"
                                If rec2.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", rec2.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                ' Column name for CustomField15. Its placeholder is appended
                                ' below, after the blank line and comment.
                                SQLInsert &= ",CustomField15"

                                ' This is the placeholder for CustomField15 above. Column names
                                ' and placeholders must stay paired one to one.
                                SQLValues &= ",:CustomField15"
                                ' PARENT_IDKEY comes from the group record itself and is left out
                                ' when empty.
                                If rec2.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", rec2.PARENT_IDKEY))
                                    SQLInsert &= ",PARENT_IDKEY"
                                    SQLValues &= ",:PARENT_IDKEY"
                                End If
                                ' Written only when the group row carries this key. An empty value
                                ' leaves the column out.
                                If rec2.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", rec2.GroupPARENT_IDKEY))
                                    SQLInsert &= ",GroupPARENT_IDKEY"
                                    SQLValues &= ",:GroupPARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out. Any other value is sent as its decimal
                                ' text.
                                If rec2.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", rec2.SeqNum.ToString))
                                    SQLInsert &= ",SeqNum"
                                    SQLValues &= ",:SeqNum"
                                End If

                                ' Example: a group with only TxnLineID and ItemGroupRef_ListID
                                ' filled gives "INSERT INTO creditmemolinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,CustomField1,...,CustomField15 )
                                ' VALUES (
                                ' :TxnLineID,:ItemGroupRef_ListID,:CustomField1,...,:CustomField15
                                ' )". That is 17 columns with 17 parameters.
                                SQLstatement &= SQLInsert & " ) VALUES ( " & SQLValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' CommandText receives the finished group insert.
                                .CommandText = SQLstatement
                            End With
                            'execute update sql command
                            commandOracle.ExecuteNonQuery()
                            ' The group row is already in the table by the time its nested lines
                            ' are handled. A failure among those lines leaves the group without
                            ' the lines that come after the failure.
                            commandOracle.Dispose()
                            'populate credit memo line group details
                            DeleteChildGroupRecordFromDB("creditmemolineret", rec2.TxnLineID)

                            ' The group's nested lines are removed just above by the group's
                            ' TxnLineID. That delete runs even when the group has no lines, and
                            ' the lines are then rewritten here. They go into creditmemolineret,
                            ' the same table that holds the memo's own lines, and this whole pass
                            ' runs after the line pass, so the delete by memo TxnID in that pass
                            ' has already happened before these rows go in. Nested lines raise no
                            ' progress event and have no cancel check of their own.
                            For Each rec3 As CreditMemoLineRet In rec2.creditMemoLineRetList
                                ' Cleared for every nested line so that no column carries over
                                ' from the previous line or from the group row.
                                SQLValues = ""
                                SQLInsert = ""
                                ' Nested lines go into the same table as the memo's own lines.
                                ' Each line's text is rebuilt here, so a failure logs the nested
                                ' line's insert.
                                SQLstatement = "INSERT INTO creditmemolineret ( "
                                ' A fresh command for every nested line. The group's command was
                                ' disposed before the nested lines began.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    ' The new command starts with no parameters, so the nested
                                    ' line's positional list is built only by the Adds below.
                                    .Parameters.Clear()
                                    ' The nested line's own TxnLineID opens its column list
                                    ' without a comma.
                                    If rec3.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", "" _
                                                                & rec3.TxnLineID))
                                        ' The nested line's TxnLineID opens both lists. It is
                                        ' separate from the group's TxnLineID used to clear the
                                        ' nested lines.
                                        SQLInsert &= "TxnLineID"
                                        SQLValues &= ":TxnLineID"
                                    End If
                                    ' The nested line's columns follow the same order as in the
                                    ' line pass, so both kinds of line produce inserts of the same
                                    ' shape for the same filled fields.
                                    If rec3.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", rec3.ItemRef_ListID))
                                        SQLInsert &= ",ItemRef_ListID"
                                        SQLValues &= ",:ItemRef_ListID"
                                    End If
                                    If rec3.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", rec3.ItemRef_FullName))
                                        SQLInsert &= ",ItemRef_FullName"
                                        SQLValues &= ",:ItemRef_FullName"
                                    End If
                                    ' Desc is written to Description, as for the memo's own lines.
                                    If rec3.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", rec3.Desc))
                                        SQLInsert &= ",Description"
                                        SQLValues &= ",:Description"
                                    End If
                                    ' Quantity and the other amount fields of a nested line are
                                    ' converted with Convert.ToDecimal and the current culture.
                                    If rec3.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(rec3.Quantity)))
                                        SQLInsert &= ",Quantity"
                                        SQLValues &= ",:Quantity"
                                    End If
                                    If rec3.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", rec3.UnitOfMeasure))
                                        SQLInsert &= ",UnitOfMeasure"
                                        SQLValues &= ",:UnitOfMeasure"
                                    End If
                                    If rec3.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", rec3.OverrideUOMSetRef_ListID))
                                        SQLInsert &= ",OverrideUOMSetRef_ListID"
                                        SQLValues &= ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If rec3.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", rec3.OverrideUOMSetRef_FullName))
                                        SQLInsert &= ",OverrideUOMSetRef_FullName"
                                        SQLValues &= ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If rec3.Rate <> "" Then
                                        .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(rec3.Rate)))
                                        SQLInsert &= ",Rate"
                                        SQLValues &= ",:Rate"
                                    End If
                                    If rec3.RatePercent <> "" Then
                                        .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(rec3.RatePercent)))
                                        SQLInsert &= ",RatePercent"
                                        SQLValues &= ",:RatePercent"
                                    End If
                                    If rec3.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", rec3.ClassRef_ListID))
                                        SQLInsert &= ",ClassRef_ListID"
                                        SQLValues &= ",:ClassRef_ListID"
                                    End If
                                    If rec3.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", rec3.ClassRef_FullName))
                                        SQLInsert &= ",ClassRef_FullName"
                                        SQLValues &= ",:ClassRef_FullName"
                                    End If
                                    ' Amount is stored as received and not derived from Quantity
                                    ' and Rate.
                                    If rec3.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(rec3.Amount)))
                                        SQLInsert &= ",Amount"
                                        SQLValues &= ",:Amount"
                                    End If
                                    If rec3.TaxAmount <> "" Then
                                        .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(rec3.TaxAmount)))
                                        SQLInsert &= ",TaxAmount"
                                        SQLValues &= ",:TaxAmount"
                                    End If
                                    If rec3.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", rec3.InvSiteRef_ListID))
                                        SQLInsert &= ",InvSiteRef_ListID"
                                        SQLValues &= ",:InvSiteRef_ListID"
                                    End If
                                    If rec3.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", rec3.InvSiteRef_FullName))
                                        SQLInsert &= ",InvSiteRef_FullName"
                                        SQLValues &= ",:InvSiteRef_FullName"
                                    End If
                                    If rec3.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", rec3.InvSiteLocRef_ListID))
                                        SQLInsert &= ",InvSiteLocRef_ListID"
                                        SQLValues &= ",:InvSiteLocRef_ListID"
                                    End If
                                    If rec3.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", rec3.InvSiteLocRef_FullName))
                                        SQLInsert &= ",InvSiteLocRef_FullName"
                                        SQLValues &= ",:InvSiteLocRef_FullName"
                                    End If
                                    If rec3.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", rec3.SerialNumber))
                                        SQLInsert &= ",SerialNumber"
                                        SQLValues &= ",:SerialNumber"
                                    End If
                                    If rec3.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", rec3.LotNumber))
                                        SQLInsert &= ",LotNumber"
                                        SQLValues &= ",:LotNumber"
                                    End If
                                    ' ServiceDate is converted with the current culture. An
                                    ' unreadable value throws and stops this memo's remaining
                                    ' groups.
                                    If rec3.ServiceDate <> "" Then
                                        .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(rec3.ServiceDate)))
                                        SQLInsert &= ",ServiceDate"
                                        SQLValues &= ",:ServiceDate"
                                    End If
                                    If rec3.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", rec3.SalesTaxCodeRef_ListID))
                                        SQLInsert &= ",SalesTaxCodeRef_ListID"
                                        SQLValues &= ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If rec3.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", rec3.SalesTaxCodeRef_FullName))
                                        SQLInsert &= ",SalesTaxCodeRef_FullName"
                                        SQLValues &= ",:SalesTaxCodeRef_FullName"
                                    End If
                                    ' IsTaxable is bound as the text received, as in the line
                                    ' pass.
                                    If rec3.IsTaxable <> "" Then
                                        .Parameters.Add(New OracleParameter("IsTaxable", rec3.IsTaxable))
                                        SQLInsert &= ",IsTaxable"
                                        SQLValues &= ",:IsTaxable"
                                    End If
                                    If rec3.Other1 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other1", rec3.Other1))
                                        SQLInsert &= ",Other1"
                                        SQLValues &= ",:Other1"
                                    End If
                                    If rec3.Other2 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other2", rec3.Other2))
                                        SQLInsert &= ",Other2"
                                        SQLValues &= ",:Other2"
                                    End If
                                    ' The CCTII_ and CCTRI_ fields of a nested line are bound as
                                    ' text, except the authorization time, which is parsed as a
                                    ' date.
                                    If rec3.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", rec3.CCTII_CreditCardNumber))
                                        SQLInsert &= ",CCTII_CreditCardNumber"
                                        SQLValues &= ",:CCTII_CreditCardNumber"
                                    End If
                                    If rec3.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", rec3.CCTII_ExpirationMonth))
                                        SQLInsert &= ",CCTII_ExpirationMonth"
                                        SQLValues &= ",:CCTII_ExpirationMonth"
                                    End If
                                    If rec3.CCTII_ExpirationYear <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", rec3.CCTII_ExpirationYear))
                                        SQLInsert &= ",CCTII_ExpirationYear"
                                        SQLValues &= ",:CCTII_ExpirationYear"
                                    End If
                                    If rec3.CCTII_NameOnCard <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_NameOnCard", rec3.CCTII_NameOnCard))
                                        SQLInsert &= ",CCTII_NameOnCard"
                                        SQLValues &= ",:CCTII_NameOnCard"
                                    End If
                                    If rec3.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", rec3.CCTII_CreditCardAddress))
                                        SQLInsert &= ",CCTII_CreditCardAddress"
                                        SQLValues &= ",:CCTII_CreditCardAddress"
                                    End If
                                    If rec3.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", rec3.CCTII_CreditCardPostalCode))
                                        SQLInsert &= ",CCTII_CreditCardPostalCode"
                                        SQLValues &= ",:CCTII_CreditCardPostalCode"
                                    End If
                                    If rec3.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", rec3.CCTII_CommercialCardCode))
                                        SQLInsert &= ",CCTII_CommercialCardCode"
                                        SQLValues &= ",:CCTII_CommercialCardCode"
                                    End If
                                    If rec3.CCTII_TransactionMode <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_TransactionMode", rec3.CCTII_TransactionMode))
                                        SQLInsert &= ",CCTII_TransactionMode"
                                        SQLValues &= ",:CCTII_TransactionMode"
                                    End If
                                    If rec3.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", rec3.CCTII_CreditCardTxnType))
                                        SQLInsert &= ",CCTII_CreditCardTxnType"
                                        SQLValues &= ",:CCTII_CreditCardTxnType"
                                    End If
                                    If rec3.CCTRI_ResultCode <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_ResultCode", rec3.CCTRI_ResultCode))
                                        SQLInsert &= ",CCTRI_ResultCode"
                                        SQLValues &= ",:CCTRI_ResultCode"
                                    End If
                                    If rec3.CCTRI_ResultMessage <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", rec3.CCTRI_ResultMessage))
                                        SQLInsert &= ",CCTRI_ResultMessage"
                                        SQLValues &= ",:CCTRI_ResultMessage"
                                    End If
                                    If rec3.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", rec3.CCTRI_CreditCardTransID))
                                        SQLInsert &= ",CCTRI_CreditCardTransID"
                                        SQLValues &= ",:CCTRI_CreditCardTransID"
                                    End If
                                    If rec3.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", rec3.CCTRI_MerchantAccountNumber))
                                        SQLInsert &= ",CCTRI_MerchantAccountNumber"
                                        SQLValues &= ",:CCTRI_MerchantAccountNumber"
                                    End If
                                    If rec3.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", rec3.CCTRI_AuthorizationCode))
                                        SQLInsert &= ",CCTRI_AuthorizationCode"
                                        SQLValues &= ",:CCTRI_AuthorizationCode"
                                    End If
                                    If rec3.CCTRI_AVSStreet <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", rec3.CCTRI_AVSStreet))
                                        SQLInsert &= ",CCTRI_AVSStreet"
                                        SQLValues &= ",:CCTRI_AVSStreet"
                                    End If
                                    If rec3.CCTRI_AVSZip <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_AVSZip", rec3.CCTRI_AVSZip))
                                        SQLInsert &= ",CCTRI_AVSZip"
                                        SQLValues &= ",:CCTRI_AVSZip"
                                    End If
                                    If rec3.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", rec3.CCTRI_CardSecurityCodeMatch))
                                        SQLInsert &= ",CCTRI_CardSecurityCodeMatch"
                                        SQLValues &= ",:CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If rec3.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", rec3.CCTRI_ReconBatchID))
                                        SQLInsert &= ",CCTRI_ReconBatchID"
                                        SQLValues &= ",:CCTRI_ReconBatchID"
                                    End If
                                    If rec3.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", rec3.CCTRI_PaymentGroupingCode))
                                        SQLInsert &= ",CCTRI_PaymentGroupingCode"
                                        SQLValues &= ",:CCTRI_PaymentGroupingCode"
                                    End If
                                    If rec3.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", rec3.CCTRI_PaymentStatus))
                                        SQLInsert &= ",CCTRI_PaymentStatus"
                                        SQLValues &= ",:CCTRI_PaymentStatus"
                                    End If
                                    ' Parsed with the current culture. Text that does not parse
                                    ' throws and ends everything left for this memo in this pass.
                                    If rec3.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(rec3.CCTRI_TxnAuthorizationTime)))
                                        SQLInsert &= ",CCTRI_TxnAuthorizationTime"
                                        SQLValues &= ",:CCTRI_TxnAuthorizationTime"
                                    End If
                                    If rec3.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", rec3.CCTRI_TxnAuthorizationStamp))
                                        SQLInsert &= ",CCTRI_TxnAuthorizationStamp"
                                        SQLValues &= ",:CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If rec3.CCTRI_ClientTransID <> "" Then
                                        .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", rec3.CCTRI_ClientTransID))
                                        SQLInsert &= ",CCTRI_ClientTransID"
                                        SQLValues &= ",:CCTRI_ClientTransID"
                                    End If

                                    ' All fifteen custom fields are always listed for a nested
                                    ' line, with DBNull standing for an empty value.
                                    If rec3.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", rec3.CustomField1))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField1"
                                    SQLValues &= ",:CustomField1"
                                    If rec3.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", rec3.CustomField2))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField2"
                                    SQLValues &= ",:CustomField2"
                                    If rec3.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", rec3.CustomField3))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField3"
                                    SQLValues &= ",:CustomField3"
                                    If rec3.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", rec3.CustomField4))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField4"
                                    SQLValues &= ",:CustomField4"
                                    If rec3.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", rec3.CustomField5))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField5"
                                    SQLValues &= ",:CustomField5"
                                    If rec3.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", rec3.CustomField6))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField6"
                                    SQLValues &= ",:CustomField6"
                                    If rec3.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", rec3.CustomField7))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField7"
                                    SQLValues &= ",:CustomField7"
                                    If rec3.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", rec3.CustomField8))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField8"
                                    SQLValues &= ",:CustomField8"
                                    If rec3.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", rec3.CustomField9))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField9"
                                    SQLValues &= ",:CustomField9"
                                    If rec3.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", rec3.CustomField10))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField10"
                                    SQLValues &= ",:CustomField10"
                                    If rec3.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", rec3.CustomField11))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField11"
                                    SQLValues &= ",:CustomField11"
                                    If rec3.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", rec3.CustomField12))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField12"
                                    SQLValues &= ",:CustomField12"
                                    If rec3.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", rec3.CustomField13))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField13"
                                    SQLValues &= ",:CustomField13"
                                    If rec3.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", rec3.CustomField14))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField14"
                                    SQLValues &= ",:CustomField14"
                                    If rec3.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", rec3.CustomField15))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                    End If
                                    SQLInsert &= ",CustomField15"
                                    SQLValues &= ",:CustomField15"
                                    ' PARENT_IDKEY comes from the nested line itself and is left
                                    ' out when empty.
                                    If rec3.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", rec3.PARENT_IDKEY))
                                        SQLInsert &= ",PARENT_IDKEY"
                                        SQLValues &= ",:PARENT_IDKEY"
                                    End If
                                    ' The nested line's group key comes from the line record
                                    ' itself, not from rec2.TxnLineID.
                                    If rec3.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", rec3.GroupPARENT_IDKEY))
                                        SQLInsert &= ",GroupPARENT_IDKEY"
                                        SQLValues &= ",:GroupPARENT_IDKEY"
                                    End If
                                    ' -1 leaves SeqNum out, just as for lines attached directly to
                                    ' the memo.
                                    If rec3.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", rec3.SeqNum.ToString))
                                        SQLInsert &= ",SeqNum"
                                        SQLValues &= ",:SeqNum"
                                    End If

                                    ' Column list and value list must match Parameters in count
                                    ' and order.
                                    SQLstatement &= SQLInsert & " ) VALUES ( " & SQLValues & " )"
                                    ' Every nested line uses the same open oConnOracle as the
                                    ' group row above it.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    ' CommandText receives the finished insert for this nested
                                    ' line.
                                    .CommandText = SQLstatement
                                End With
                                'execute update sql command
                                commandOracle.ExecuteNonQuery()
                                ' Reached only after a normal return from ExecuteNonQuery. On an
                                ' exception the Catch disposes the command.
                                commandOracle.Dispose()
                            Next rec3
                        Next
                        ' Raised only after every group of this memo, and all of their nested
                        ' lines, has been written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure in a group or in one of its nested lines stops everything left
                        ' for this memo in this pass. Rows already inserted, including the current
                        ' group row, stay in the table.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log names the memo's TxnID. The text shows either the group insert
                        ' or the nested line insert, whichever was being built when the failure
                        ' happened.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & rec.TxnID & ". " & SQLstatement & " " & ex.Message, gMyName, False)
                        ' As in the other passes, NewError receives TableNameQB and the exception
                        ' message, but not the statement text.
                        Call NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next rec

        End If
    End Sub

End Class
