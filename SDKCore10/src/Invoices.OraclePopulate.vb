Imports Oracle.ManagedDataAccess.Client

Partial Public Class Invoices

#Region "Populate database methods"

    ''' <summary>
    ''' Copies each invoice in _invoiceList into the invoice table. It updates the row whose TxnID
    ''' matches and inserts one otherwise. When gSupportSubTablesPopulate is set, it then rewrites
    ''' linked transactions, line items and line groups in three more passes over the same list.
    ''' Each record runs in its own Try, so a failing record is logged through glog and NewError and
    ''' the loop moves on. Setting gCancel stops the whole method at the next record check, child
    ''' passes included. An empty list writes nothing and raises no events. A Nothing list throws at
    ''' the first For Each, which is outside every Try.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _invoiceList As List(Of Invoice))

        ' sql, sqlLine and sqlLine1 are shared by every statement the method builds. Each is reset
        ' before a statement is assembled, because the text is built only by appending.
        Dim sql As String = ""
        ' sqlLine plays two roles. On the update path it is the whole statement, from "UPDATE
        ' invoice Set " through the WHERE clause. On every insert path it holds only the column
        ' list, while the "INSERT INTO" text and the parentheses live in sql.
        Dim sqlLine As String = ""
        ' sqlLine1 only ever receives placeholders. After an update it still holds whatever the
        ' last insert left in it, which does no harm because each insert path clears it before
        ' appending anything.
        Dim sqlLine1 As String = ""

        ' This is declared as Object because it holds whatever ExecuteScalar returns. It lives
        ' outside the loop, so its value carries over from one record to the next unless the
        ' lookup below replaces it.
        Dim count As Object = 0

        ' These are the totals of child rows across the invoices written in the first loop. Each
        ' child pass passes its total as the second argument of ChildRecordEvent.
        Dim linkedtxnCount As Long = 0
        ' This total sums only each invoice's top-level invoiceLineRetList. Lines nested inside
        ' groups are not counted, which fits the group pass raising no progress event for them.
        Dim invoiceLineRetCount As Long = 0
        ' This total counts groups, not the lines inside them. In the group pass, the second
        ' argument of ChildRecordEvent is therefore the number of groups across the invoices whose
        ' own row was written.
        Dim invoiceLineGroupRetCount As Long = 0

        ' The body sits in a Try, so one bad record is logged and the remaining records still run.
        ' A bad record here means an unreadable date or number, or a database error. Rows written
        ' for earlier records are not undone.
        For Each rec In _invoiceList

            ' The Try opens before the cancel check, so the cancel Return also runs inside it. A
            ' Return inside a Try leaves the method normally and does not reach the Catch.
            Try

                ' Cancel is checked before each record, so rows already written for earlier
                ' records stay. Return leaves the method at once, so none of the child passes run
                ' after a cancel.
                If gCancel = True Then
                    ' CancelEvent is raised before the Return so a listener learns the run
                    ' stopped. After it, this method raises no RecordEvent, ChildRecordEvent or
                    ' ChildTableEvent.
                    RaiseEvent CancelEvent()
                    ' Because this Return also skips the child passes, a cancel during the invoice
                    ' loop leaves linkedtxnret, invoicelineret and invoicelinegroupret exactly as
                    ' they were. That holds even for invoices whose own rows were updated earlier
                    ' in this run.
                    Return
                End If

                ' Only sqlLine is cleared here. sqlLine1 is used only on the insert path and is
                ' cleared there.
                sqlLine = ""

                ' The status is raised for every record before the update-or-insert choice is
                ' made.
                RaiseEvent StatusEvent("Sending to database: Invoice")

                ' The existence lookup runs only when one of these three settings holds. Otherwise
                ' no query is sent, count keeps the value it had after the previous record, and
                ' that value alone decides between update and insert. It starts at 0, so a first
                ' record with no lookup is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup counts rows instead of testing for one, so duplicates in the
                    ' table still lead to the update path. For example, two stored rows sharing a
                    ' TxnID give a count of 2, and the update below, whose WHERE matches on TxnID
                    ' alone, then rewrites both rows.
                    sql = "SELECT COUNT(*) FROM invoice WHERE TxnID = :TxnID"

                    ' commandOracle and oConnOracle are shared fields. Each statement in this
                    ' method assigns a new command to commandOracle.
                    commandOracle = New OracleCommand(sql, oConnOracle)
                    ' If() substitutes "" for a Nothing TxnID, so the parameter always has a value
                    ' to bind.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(rec.TxnID, "")))
                    ' COUNT(*) always returns one row, holding 0 when no invoice has this TxnID.
                    ' ExecuteScalar therefore yields a number here, not Nothing.
                    count = commandOracle.ExecuteScalar()
                    ' Oracle treats an empty string as NULL, and a comparison with NULL matches no
                    ' row. A record whose TxnID is blank or Nothing therefore counts 0 here and is
                    ' sent down the insert path.
                    commandOracle.Dispose()
                End If

                ' Any count above 0 takes the update path. Because count is an Object, this
                ' comparison is resolved at run time.
                If count > 0 Then

                    ' The SET list is built piece by piece from the fields that have values, in a
                    ' fixed field order.
                    sqlLine = "UPDATE invoice Set "
                    ' A fresh command is made per record. It gets its connection and text only
                    ' after all the parameters are in place.
                    commandOracle = New OracleCommand

                    ' The command leaves BindByName at its ODP.NET default of False, so parameters
                    ' bind by position, not by name. Each Parameters.Add must run in the same
                    ' order as its placeholder is appended to sqlLine. Moving one Add out of step
                    ' with its text shifts every later value into the wrong column. The parameter
                    ' names play no part in the binding.
                    With commandOracle
                        ' A newly made command starts with an empty parameter collection, so after
                        ' this call the collection is empty. The first Add below therefore fills
                        ' position one, which must match the first placeholder in sqlLine.
                        .Parameters.Clear()
                        ' A field that is empty or Nothing is left out of the SET list, because VB
                        ' string comparison treats Nothing as equal to "". A blank incoming field
                        ' therefore leaves the stored column untouched rather than clearing it.
                        If rec.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text the culture
                            ' cannot read throws FormatException before anything is sent. The
                            ' Catch below then logs the record, and it is neither updated nor
                            ' inserted.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
                            ' As a worked example, with TimeCreated, TimeModified and TxnID
                            ' present, the text becomes "UPDATE invoice Set TimeCreated
                            ' =:TimeCreated,TimeModified=:TimeModified WHERE TxnID=:TxnID". Every
                            ' field after the first adds its own leading comma.
                            sqlLine &= "TimeCreated =:TimeCreated"
                        End If
                        ' When TimeCreated is blank, this becomes the first SET item and starts
                        ' with a stray comma, as in "UPDATE invoice Set
                        ' ,TimeModified=:TimeModified". The Replace after the last field removes
                        ' that comma. The same happens for whichever later field turns out to be
                        ' first.
                        If rec.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
                            sqlLine &= ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence is bound as the string received, with no parsing. Unlike
                        ' the date and amount fields, it cannot make the record throw before the
                        ' statement is sent.
                        If rec.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", rec.EditSequence))
                            sqlLine &= ",EditSequence=:EditSequence"
                        End If
                        ' TxnNumber is bound as text, and this method converts nothing. Any
                        ' conversion to the column's type happens in the database, and text the
                        ' database cannot convert fails the statement and sends the record to the
                        ' Catch.
                        If rec.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", rec.TxnNumber))
                            sqlLine &= ",TxnNumber=:TxnNumber"
                        End If
                        ' Each reference's ListID and FullName are tested separately. An incoming
                        ' record with a ListID but a blank FullName updates only the ListID column
                        ' and keeps whatever name is already stored.
                        If rec.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", rec.CustomerRef_ListID))
                            sqlLine &= ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        ' FullName is checked on its own, so a record that carries only a name
                        ' changes the name column and leaves the stored ListID in place.
                        If rec.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", rec.CustomerRef_FullName))
                            sqlLine &= ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        ' Class references follow the same pairwise rule as the customer
                        ' reference: each of the two columns is written only when its own field is
                        ' non-blank.
                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", rec.ClassRef_ListID))
                            sqlLine &= ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", rec.ClassRef_FullName))
                            sqlLine &= ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        ' The receivable account columns are written from the record's text as
                        ' received. Nothing here checks that the ListID and FullName refer to the
                        ' same account.
                        If rec.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_ListID", rec.ARAccountRef_ListID))
                            sqlLine &= ",ARAccountRef_ListID=:ARAccountRef_ListID"
                        End If
                        If rec.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_FullName", rec.ARAccountRef_FullName))
                            sqlLine &= ",ARAccountRef_FullName=:ARAccountRef_FullName"
                        End If
                        ' Template references follow the same rule, so a blank template field on
                        ' the incoming record leaves the stored template column as it was.
                        If rec.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", rec.TemplateRef_ListID))
                            sqlLine &= ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If
                        If rec.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", rec.TemplateRef_FullName))
                            sqlLine &= ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If
                        ' TxnDate goes through the same Convert.ToDateTime parsing as the two time
                        ' fields. A value that carries only a date therefore becomes that date at
                        ' midnight.
                        If rec.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(rec.TxnDate)))
                            sqlLine &= ",TxnDate=:TxnDate"
                        End If
                        ' RefNumber is bound as text, so leading zeros and letters in it are sent
                        ' to the database exactly as received.
                        If rec.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", rec.RefNumber))
                            sqlLine &= ",RefNumber=:RefNumber"
                        End If
                        ' Addr1 through Addr5 are separate optional columns. For example, a record
                        ' that shortens an address from three lines to two leaves the old third
                        ' line stored, because the blank Addr3 adds no SET item.
                        If rec.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(",BillAddress_Addr1", rec.BillAddress_Addr1))
                            sqlLine &= ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If
                        ' From Addr2 onward, each block carries its own leading comma in the SET
                        ' text. Removing or reordering any one block keeps the text valid as long
                        ' as its Parameters.Add moves with it.
                        If rec.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", rec.BillAddress_Addr2))
                            sqlLine &= ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If
                        If rec.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", rec.BillAddress_Addr3))
                            sqlLine &= ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If
                        If rec.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", rec.BillAddress_Addr4))
                            sqlLine &= ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If
                        If rec.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", rec.BillAddress_Addr5))
                            sqlLine &= ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If
                        ' City, State, PostalCode and Country are independent columns. Each is
                        ' written only when that piece has text, so a partial address changes only
                        ' the pieces supplied.
                        If rec.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", rec.BillAddress_City))
                            sqlLine &= ",BillAddress_City=:BillAddress_City"
                        End If
                        If rec.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", rec.BillAddress_State))
                            sqlLine &= ",BillAddress_State=:BillAddress_State"
                        End If
                        ' The postal code stays text, so codes with leading zeros or letters are
                        ' passed through unchanged.
                        If rec.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", rec.BillAddress_PostalCode))
                            sqlLine &= ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If
                        If rec.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", rec.BillAddress_Country))
                            sqlLine &= ",BillAddress_Country=:BillAddress_Country"
                        End If
                        ' A blank note does not clear a stored one. The note is one more optional
                        ' SET item, bound exactly as given.
                        If rec.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", rec.BillAddress_Note))
                            sqlLine &= ",BillAddress_Note=:BillAddress_Note"
                        End If
                        ' The shipping fields repeat the billing pattern column for column, from
                        ' Addr1 to Note. They are tested independently of the billing fields, so a
                        ' record can change one address without touching the other.
                        If rec.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", rec.ShipAddress_Addr1))
                            sqlLine &= ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        If rec.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", rec.ShipAddress_Addr2))
                            sqlLine &= ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        If rec.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", rec.ShipAddress_Addr3))
                            sqlLine &= ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        If rec.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", rec.ShipAddress_Addr4))
                            sqlLine &= ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        ' Addr5 is the last shipping line. As with billing, a blank value here
                        ' keeps any fifth line already stored.
                        If rec.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", rec.ShipAddress_Addr5))
                            sqlLine &= ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        If rec.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", rec.ShipAddress_City))
                            sqlLine &= ",ShipAddress_City=:ShipAddress_City"
                        End If
                        If rec.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", rec.ShipAddress_State))
                            sqlLine &= ",ShipAddress_State=:ShipAddress_State"
                        End If
                        If rec.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", rec.ShipAddress_PostalCode))
                            sqlLine &= ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        ' A blank country keeps the stored one. Nothing ties the shipping country
                        ' to the billing country.
                        If rec.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", rec.ShipAddress_Country))
                            sqlLine &= ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        If rec.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", rec.ShipAddress_Note))
                            sqlLine &= ",ShipAddress_Note=:ShipAddress_Note"
                        End If
                        ' Flags such as IsPending are passed as the text received, not converted
                        ' to a Boolean. The column gets whatever string the source supplied.
                        If rec.IsPending <> "" Then
                            .Parameters.Add(New OracleParameter("IsPending", rec.IsPending))
                            sqlLine &= ",IsPending=:IsPending"
                        End If
                        ' IsFinanceCharge is sent as text like IsPending, so differently cased
                        ' spellings such as "true" and "True" reach the column as different
                        ' strings.
                        If rec.IsFinanceCharge <> "" Then
                            .Parameters.Add(New OracleParameter("IsFinanceCharge", rec.IsFinanceCharge))
                            sqlLine &= ",IsFinanceCharge=:IsFinanceCharge"
                        End If
                        ' PONumber is bound as text, without trimming or any format check.
                        If rec.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", rec.PONumber))
                            sqlLine &= ",PONumber=:PONumber"
                        End If
                        ' Terms references follow the pairwise ListID and FullName rule, so either
                        ' half can change without the other.
                        If rec.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", rec.TermsRef_ListID))
                            sqlLine &= ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If rec.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", rec.TermsRef_FullName))
                            sqlLine &= ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        ' DueDate is parsed like TxnDate. No check compares it with TxnDate here,
                        ' so a due date earlier than the transaction date is written as it comes.
                        If rec.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(rec.DueDate)))
                            sqlLine &= ",DueDate=:DueDate"
                        End If
                        ' Sales rep references follow the same pairwise rule as the other
                        ' references.
                        If rec.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", rec.SalesRepRef_ListID))
                            sqlLine &= ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If
                        If rec.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", rec.SalesRepRef_FullName))
                            sqlLine &= ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If
                        ' FOB is free text bound unchanged. A blank value keeps the stored text.
                        If rec.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", rec.FOB))
                            sqlLine &= ",FOB=:FOB"
                        End If
                        ' ShipDate uses the same culture-based parsing as the other dates. Text
                        ' the culture cannot read makes the whole record fail before the update is
                        ' sent.
                        If rec.ShipDate <> "" Then
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(rec.ShipDate)))
                            sqlLine &= ",ShipDate=:ShipDate"
                        End If
                        ' Ship method references follow the pairwise ListID and FullName rule.
                        If rec.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", rec.ShipMethodRef_ListID))
                            sqlLine &= ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If
                        If rec.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", rec.ShipMethodRef_FullName))
                            sqlLine &= ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If
                        If rec.Subtotal <> "" Then
                            ' Amounts are parsed with Convert.ToDecimal under the current culture,
                            ' which also accepts group separators. Under an en-US culture
                            ' "1,234.50" becomes 1234.50. In a culture whose decimal mark is a
                            ' comma, the same text parses differently or throws. A throw skips the
                            ' whole record.
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(rec.Subtotal)))
                            ' Like every SET item after the first, Subtotal adds a comma before
                            ' itself. The items are joined with no spaces, as in
                            ' ",Subtotal=:Subtotal,SalesTaxTotal=:SalesTaxTotal".
                            sqlLine &= ",Subtotal=:Subtotal"
                        End If
                        ' Item sales tax references follow the same pairwise rule as the other
                        ' references.
                        If rec.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", rec.ItemSalesTaxRef_ListID))
                            sqlLine &= ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        If rec.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", rec.ItemSalesTaxRef_FullName))
                            sqlLine &= ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        If rec.SalesTaxPercentage <> "" Then
                            ' The percentage is stored exactly as given, with no scaling. For
                            ' example, "8.25" is written as 8.25, not 0.0825.
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(rec.SalesTaxPercentage)))
                            sqlLine &= ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If
                        ' Convert.ToDecimal accepts a leading sign and surrounding spaces but not
                        ' exponent notation. For example, "-12.50" binds as -12.50, while "1E3"
                        ' throws and skips the whole record.
                        If rec.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(rec.SalesTaxTotal)))
                            sqlLine &= ",SalesTaxTotal=:SalesTaxTotal"
                        End If
                        ' AppliedAmount is parsed the same way. A value such as "0" is written as
                        ' zero, because only a blank field is skipped.
                        If rec.AppliedAmount <> "" Then
                            .Parameters.Add(New OracleParameter("AppliedAmount", Convert.ToDecimal(rec.AppliedAmount)))
                            sqlLine &= ",AppliedAmount=:AppliedAmount"
                        End If
                        ' BalanceRemaining may be negative or zero. Any text that parses is
                        ' written, and only a blank value leaves the stored balance alone.
                        If rec.BalanceRemaining <> "" Then
                            .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(rec.BalanceRemaining)))
                            sqlLine &= ",BalanceRemaining=:BalanceRemaining"
                        End If
                        ' Currency references follow the pairwise rule, so a record can change the
                        ' currency ListID without changing its name column.
                        If rec.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", rec.CurrencyRef_ListID))
                            sqlLine &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If rec.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", rec.CurrencyRef_FullName))
                            sqlLine &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If rec.ExchangeRate <> "" Then
                            ' The exchange rate is parsed as a decimal under the current culture,
                            ' like the other amounts. A value that does not parse throws and skips
                            ' the record.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(rec.ExchangeRate)))
                            sqlLine &= ",ExchangeRate=:ExchangeRate"
                        End If
                        ' BalRemainingInHomeCurrency is parsed on its own. Nothing here checks
                        ' that it matches BalanceRemaining multiplied by ExchangeRate.
                        If rec.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("BalRemainingInHomeCurrency", Convert.ToDecimal(rec.BalRemainingInHomeCurrency)))
                            sqlLine &= ",BalRemainingInHomeCurrency=:BalRemainingInHomeCurrency"
                        End If
                        ' Memo text is bound without trimming or a length check. Text longer than
                        ' the column allows makes the database reject the whole statement, so the
                        ' record lands in the Catch and none of its columns change.
                        If rec.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", rec.Memo))
                            sqlLine &= ",Memo=:Memo"
                        End If
                        ' IsPaid is stored as the text received, like the other flags.
                        If rec.IsPaid <> "" Then
                            .Parameters.Add(New OracleParameter("IsPaid", rec.IsPaid))
                            sqlLine &= ",IsPaid=:IsPaid"
                        End If
                        ' Customer message references follow the pairwise ListID and FullName
                        ' rule.
                        If rec.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", rec.CustomerMsgRef_ListID))
                            sqlLine &= ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If
                        If rec.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", rec.CustomerMsgRef_FullName))
                            sqlLine &= ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded below are each an
                        ' independent optional text column. One flag can be set while the others
                        ' keep their stored values.
                        If rec.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", rec.IsToBePrinted))
                            sqlLine &= ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If rec.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", rec.IsToBeEmailed))
                            sqlLine &= ",IsToBeEmailed=:IsToBeEmailed"
                        End If
                        If rec.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", rec.IsTaxIncluded))
                            sqlLine &= ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        ' Customer sales tax code references follow the same pairwise rule as the
                        ' other references.
                        If rec.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", rec.CustSalesTaxCodeRef_ListID))
                            sqlLine &= ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        End If
                        If rec.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", rec.CustSalesTaxCodeRef_FullName))
                            sqlLine &= ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        End If
                        ' SuggestedDiscountAmount is parsed as a decimal under the current
                        ' culture, so text that does not parse skips the whole record.
                        If rec.SuggestedDiscountAmount <> "" Then
                            .Parameters.Add(New OracleParameter("SuggestedDiscountAmount", Convert.ToDecimal(rec.SuggestedDiscountAmount)))
                            sqlLine &= ",SuggestedDiscountAmount=:SuggestedDiscountAmount"
                        End If
                        ' SuggestedDiscountDate is parsed as a date under the current culture and
                        ' becomes midnight when it holds no time.
                        If rec.SuggestedDiscountDate <> "" Then
                            .Parameters.Add(New OracleParameter("SuggestedDiscountDate", Convert.ToDateTime(rec.SuggestedDiscountDate)))
                            sqlLine &= ",SuggestedDiscountDate=:SuggestedDiscountDate"
                        End If
                        ' Other is free text passed unchanged.
                        If rec.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", rec.Other))
                            sqlLine &= ",Other=:Other"
                        End If
                        ' ExternalGUID is bound as text with no format check. Any string the
                        ' source supplies is written.
                        If rec.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", rec.ExternalGUID))
                            sqlLine &= ",ExternalGUID=:ExternalGUID"
                        End If
                        ' On update, the fifteen custom fields are appended in ascending order,
                        ' and each is included only when it has text. For example, a record with
                        ' only CustomField3 set adds just ",CustomField3=:CustomField3".
                        If rec.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", rec.CustomField1))
                            sqlLine &= ",CustomField1=:CustomField1"
                        End If
                        If rec.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", rec.CustomField2))
                            sqlLine &= ",CustomField2=:CustomField2"
                        End If
                        If rec.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", rec.CustomField3))
                            sqlLine &= ",CustomField3=:CustomField3"
                        End If
                        If rec.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", rec.CustomField4))
                            sqlLine &= ",CustomField4=:CustomField4"
                        End If
                        If rec.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", rec.CustomField5))
                            sqlLine &= ",CustomField5=:CustomField5"
                        End If
                        If rec.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", rec.CustomField6))
                            sqlLine &= ",CustomField6=:CustomField6"
                        End If
                        If rec.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", rec.CustomField7))
                            sqlLine &= ",CustomField7=:CustomField7"
                        End If
                        If rec.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", rec.CustomField8))
                            sqlLine &= ",CustomField8=:CustomField8"
                        End If
                        If rec.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", rec.CustomField9))
                            sqlLine &= ",CustomField9=:CustomField9"
                        End If
                        If rec.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", rec.CustomField10))
                            sqlLine &= ",CustomField10=:CustomField10"
                        End If
                        If rec.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", rec.CustomField11))
                            sqlLine &= ",CustomField11=:CustomField11"
                        End If
                        If rec.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", rec.CustomField12))
                            sqlLine &= ",CustomField12=:CustomField12"
                        End If
                        If rec.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", rec.CustomField13))
                            sqlLine &= ",CustomField13=:CustomField13"
                        End If
                        If rec.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", rec.CustomField14))
                            sqlLine &= ",CustomField14=:CustomField14"
                        End If
                        If rec.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", rec.CustomField15))
                            sqlLine &= ",CustomField15=:CustomField15"
                        End If

                        ' UserData is set only when the record carries some. A blank value keeps
                        ' what is already stored.
                        If rec.UserData <> "" Then
                            ' UserData is added after the custom fields, so its parameter must
                            ' follow theirs to stay in step with the text.
                            .Parameters.Add(New OracleParameter("UserData", rec.UserData))
                            sqlLine &= ",UserData=:UserData"
                        End If

                        ' When gSetLSDataQBAddedQBUpdated is set, LSData records how the source
                        ' record stands. It is "QBAdded" when TimeCreated equals TimeModified, and
                        ' "QBUpdated" when the record was modified after it was created. For
                        ' example, created and modified both at 10:00 gives QBAdded, while created
                        ' at 10:00 and modified at 10:05 gives QBUpdated. A TimeCreated later than
                        ' TimeModified adds nothing in this block.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' DateTime.Parse throws on an empty or unreadable time. With this
                            ' setting on, a record missing either time fails as a whole and goes
                            ' to the Catch, even though the blocks above quietly skip empty times.
                            If System.DateTime.Parse(rec.TimeCreated) = System.DateTime.Parse(rec.TimeModified) Then
                                ' The test compares parsed DateTime values, not strings. Two
                                ' spellings of the same instant, such as with and without a
                                ' seconds part of zero, count as equal and give QBAdded.
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sqlLine &= ",LSData=:LSData"
                            ElseIf System.DateTime.Parse(rec.TimeCreated) < System.DateTime.Parse(rec.TimeModified) Then
                                ' Both times are parsed again for the ElseIf. The parses use the
                                ' same current-culture rules as Convert.ToDateTime above, so they
                                ' agree with the values bound for TimeCreated and TimeModified.
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sqlLine &= ",LSData=:LSData"
                            End If
                        End If
                        ' Replace looks for the exact text "UPDATE invoice Set ,", which can occur
                        ' only at the start, so it removes just the leading comma left when
                        ' TimeCreated was blank. For example, "UPDATE invoice Set
                        ' ,EditSequence=:EditSequence" becomes "UPDATE invoice Set
                        ' EditSequence=:EditSequence", and commas between later items are
                        ' untouched.
                        sqlLine = sqlLine.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")

                        ' TxnID is bound last because its placeholder comes last in the text,
                        ' after every SET item.
                        If rec.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", rec.TxnID))
                            sqlLine &= " WHERE TxnID=:TxnID"
                        End If
                        ' The connection is attached only now. Nothing in this method opens
                        ' oConnOracle, so it must already be open when OraclePopulate runs.
                        .Connection = oConnOracle
                        ' CommandType.Text tells the provider that CommandText holds a SQL
                        ' statement rather than a stored procedure name.
                        .CommandType = CommandType.Text
                        ' The update text comes from sqlLine, not sql. On this path sql still
                        ' holds the COUNT query, or older text when the lookup was skipped, and it
                        ' is not used.
                        .CommandText = sqlLine
                    End With
                    ' The row count that ExecuteNonQuery returns is not read. gRowsUpdated rises
                    ' whenever the statement runs without an error, even when its WHERE clause
                    ' matches no row.
                    commandOracle.ExecuteNonQuery()
                    ' This Dispose is reached only when the execute succeeds. When ExecuteNonQuery
                    ' throws, control jumps to the Catch, which disposes commandOracle there.
                    commandOracle.Dispose()

                    ' This count rises only after ExecuteNonQuery returns. A record that throws is
                    ' counted neither as updated nor as added.
                    gRowsUpdated += 1
                Else

                    ' On insert, sqlLine holds the column list and sqlLine1 the matching
                    ' placeholder list. Both must grow in the same order as the parameters.
                    sqlLine = ""
                    ' sqlLine1 is cleared only here on the invoice path, so the placeholder list
                    ' never carries text from an earlier insert into this one.
                    sqlLine1 = ""

                    ' Assigning sql here discards the lookup text. It becomes the full INSERT
                    ' statement only after both lists are complete, when the column list, " )
                    ' VALUES ( " and the placeholders are appended.
                    sql = "INSERT INTO invoice ( "

                    ' As on the update path, the command is created without a connection or text.
                    ' Both are attached once the statement text is complete.
                    commandOracle = New OracleCommand

                    ' The positional binding rule from the update applies here too. Each Add
                    ' happens in the same step as its column goes into sqlLine and its placeholder
                    ' into sqlLine1, which keeps all three lists in one order.
                    With commandOracle
                        ' Clearing the new command's parameters leaves it empty, so the first Add
                        ' below is position one and pairs with the first column.
                        .Parameters.Clear()
                        ' TxnID opens the column list, so it is the one entry added without a
                        ' leading comma. Every later entry starts with one.
                        If rec.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", rec.TxnID))
                            ' TxnID takes no comma because it is the first column written. Every
                            ' later block adds a comma in front, so this block must stay first for
                            ' the column list to start cleanly.
                            sqlLine &= "TxnID"
                            ' Each placeholder is the column name with a colon in front. For
                            ' example, a record with TxnID and EditSequence produces the VALUES
                            ' list ":TxnID,:EditSequence".
                            sqlLine1 &= ":TxnID"
                        End If
                        If rec.TimeCreated <> "" Then
                            ' Times and dates are parsed as in the update. An unreadable value
                            ' throws before anything is written.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
                            ' Each insert block appends its comma to both lists in the same step.
                            ' That keeps the number of columns equal to the number of
                            ' placeholders.
                            sqlLine &= ",TimeCreated"
                            sqlLine1 &= ",:TimeCreated"
                        End If
                        ' A blank field leaves its column out of the INSERT entirely, so the new
                        ' row gets whatever the table supplies for that column rather than an
                        ' empty string.
                        If rec.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
                            sqlLine &= ",TimeModified"
                            sqlLine1 &= ",:TimeModified"
                        End If
                        If rec.EditSequence <> "" Then
                            ' EditSequence is inserted as the text received and cannot cause a
                            ' parse failure.
                            .Parameters.Add(New OracleParameter("EditSequence", rec.EditSequence))
                            sqlLine &= ",EditSequence"
                            sqlLine1 &= ",:EditSequence"
                        End If
                        If rec.TxnNumber <> "" Then
                            ' TxnNumber is inserted as text. Any conversion to the column's type
                            ' is left to the database.
                            .Parameters.Add(New OracleParameter("TxnNumber", rec.TxnNumber))
                            sqlLine &= ",TxnNumber"
                            sqlLine1 &= ",:TxnNumber"
                        End If
                        ' On insert, the two halves of each reference are still tested separately.
                        ' A record with a FullName but a blank ListID creates a row with no stored
                        ' ListID.
                        If rec.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", rec.CustomerRef_ListID))
                            sqlLine &= ",CustomerRef_ListID"
                            sqlLine1 &= ",:CustomerRef_ListID"
                        End If
                        If rec.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", rec.CustomerRef_FullName))
                            sqlLine &= ",CustomerRef_FullName"
                            sqlLine1 &= ",:CustomerRef_FullName"
                        End If
                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", rec.ClassRef_ListID))
                            sqlLine &= ",ClassRef_ListID"
                            sqlLine1 &= ",:ClassRef_ListID"
                        End If
                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", rec.ClassRef_FullName))
                            sqlLine &= ",ClassRef_FullName"
                            sqlLine1 &= ",:ClassRef_FullName"
                        End If
                        If rec.ARAccountRef_ListID <> "" Then
                            ' The receivable account columns go in as given, each half written
                            ' only when present.
                            .Parameters.Add(New OracleParameter("ARAccountRef_ListID", rec.ARAccountRef_ListID))
                            sqlLine &= ",ARAccountRef_ListID"
                            sqlLine1 &= ",:ARAccountRef_ListID"
                        End If
                        If rec.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_FullName", rec.ARAccountRef_FullName))
                            sqlLine &= ",ARAccountRef_FullName"
                            sqlLine1 &= ",:ARAccountRef_FullName"
                        End If
                        If rec.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", rec.TemplateRef_ListID))
                            sqlLine &= ",TemplateRef_ListID"
                            sqlLine1 &= ",:TemplateRef_ListID"
                        End If
                        If rec.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", rec.TemplateRef_FullName))
                            sqlLine &= ",TemplateRef_FullName"
                            sqlLine1 &= ",:TemplateRef_FullName"
                        End If
                        If rec.TxnDate <> "" Then
                            ' TxnDate is parsed with the current culture before anything is sent.
                            ' Text the culture cannot read skips the whole insert for this record.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(rec.TxnDate)))
                            sqlLine &= ",TxnDate"
                            sqlLine1 &= ",:TxnDate"
                        End If
                        If rec.RefNumber <> "" Then
                            ' RefNumber is inserted as text, so leading zeros are sent as
                            ' received.
                            .Parameters.Add(New OracleParameter("RefNumber", rec.RefNumber))
                            sqlLine &= ",RefNumber"
                            sqlLine1 &= ",:RefNumber"
                        End If
                        If rec.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(",BillAddress_Addr1", rec.BillAddress_Addr1))
                            sqlLine &= ",BillAddress_Addr1"
                            sqlLine1 &= ",:BillAddress_Addr1"
                        End If
                        If rec.BillAddress_Addr2 <> "" Then
                            ' The billing address lines go in as separate optional columns. A
                            ' record with only Addr1 and Addr2 leaves Addr3 through Addr5 out of
                            ' the statement.
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", rec.BillAddress_Addr2))
                            sqlLine &= ",BillAddress_Addr2"
                            sqlLine1 &= ",:BillAddress_Addr2"
                        End If
                        If rec.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", rec.BillAddress_Addr3))
                            sqlLine &= ",BillAddress_Addr3"
                            sqlLine1 &= ",:BillAddress_Addr3"
                        End If
                        If rec.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", rec.BillAddress_Addr4))
                            sqlLine &= ",BillAddress_Addr4"
                            sqlLine1 &= ",:BillAddress_Addr4"
                        End If
                        If rec.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", rec.BillAddress_Addr5))
                            sqlLine &= ",BillAddress_Addr5"
                            sqlLine1 &= ",:BillAddress_Addr5"
                        End If
                        If rec.BillAddress_City <> "" Then
                            ' City, State, PostalCode and Country each become a column only when
                            ' present, so a new row can hold a partial address.
                            .Parameters.Add(New OracleParameter("BillAddress_City", rec.BillAddress_City))
                            sqlLine &= ",BillAddress_City"
                            sqlLine1 &= ",:BillAddress_City"
                        End If
                        If rec.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", rec.BillAddress_State))
                            sqlLine &= ",BillAddress_State"
                            sqlLine1 &= ",:BillAddress_State"
                        End If
                        If rec.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", rec.BillAddress_PostalCode))
                            sqlLine &= ",BillAddress_PostalCode"
                            sqlLine1 &= ",:BillAddress_PostalCode"
                        End If
                        If rec.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", rec.BillAddress_Country))
                            sqlLine &= ",BillAddress_Country"
                            sqlLine1 &= ",:BillAddress_Country"
                        End If
                        If rec.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", rec.BillAddress_Note))
                            sqlLine &= ",BillAddress_Note"
                            sqlLine1 &= ",:BillAddress_Note"
                        End If
                        If rec.ShipAddress_Addr1 <> "" Then
                            ' The shipping address goes in with the same column-by-column rules as
                            ' the billing address, and independently of it.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", rec.ShipAddress_Addr1))
                            sqlLine &= ",ShipAddress_Addr1"
                            sqlLine1 &= ",:ShipAddress_Addr1"
                        End If
                        If rec.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", rec.ShipAddress_Addr2))
                            sqlLine &= ",ShipAddress_Addr2"
                            sqlLine1 &= ",:ShipAddress_Addr2"
                        End If
                        If rec.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", rec.ShipAddress_Addr3))
                            sqlLine &= ",ShipAddress_Addr3"
                            sqlLine1 &= ",:ShipAddress_Addr3"
                        End If
                        If rec.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", rec.ShipAddress_Addr4))
                            sqlLine &= ",ShipAddress_Addr4"
                            sqlLine1 &= ",:ShipAddress_Addr4"
                        End If
                        If rec.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", rec.ShipAddress_Addr5))
                            sqlLine &= ",ShipAddress_Addr5"
                            sqlLine1 &= ",:ShipAddress_Addr5"
                        End If
                        If rec.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", rec.ShipAddress_City))
                            sqlLine &= ",ShipAddress_City"
                            sqlLine1 &= ",:ShipAddress_City"
                        End If
                        If rec.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", rec.ShipAddress_State))
                            sqlLine &= ",ShipAddress_State"
                            sqlLine1 &= ",:ShipAddress_State"
                        End If
                        If rec.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", rec.ShipAddress_PostalCode))
                            sqlLine &= ",ShipAddress_PostalCode"
                            sqlLine1 &= ",:ShipAddress_PostalCode"
                        End If
                        If rec.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", rec.ShipAddress_Country))
                            sqlLine &= ",ShipAddress_Country"
                            sqlLine1 &= ",:ShipAddress_Country"
                        End If
                        If rec.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", rec.ShipAddress_Note))
                            sqlLine &= ",ShipAddress_Note"
                            sqlLine1 &= ",:ShipAddress_Note"
                        End If
                        If rec.IsPending <> "" Then
                            ' The flag columns on insert take the text received, so the stored
                            ' values keep whatever spelling the source used.
                            .Parameters.Add(New OracleParameter("IsPending", rec.IsPending))
                            sqlLine &= ",IsPending"
                            sqlLine1 &= ",:IsPending"
                        End If
                        If rec.IsFinanceCharge <> "" Then
                            .Parameters.Add(New OracleParameter("IsFinanceCharge", rec.IsFinanceCharge))
                            sqlLine &= ",IsFinanceCharge"
                            sqlLine1 &= ",:IsFinanceCharge"
                        End If
                        If rec.PONumber <> "" Then
                            ' PONumber is inserted as text, unchanged.
                            .Parameters.Add(New OracleParameter("PONumber", rec.PONumber))
                            sqlLine &= ",PONumber"
                            sqlLine1 &= ",:PONumber"
                        End If
                        If rec.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", rec.TermsRef_ListID))
                            sqlLine &= ",TermsRef_ListID"
                            sqlLine1 &= ",:TermsRef_ListID"
                        End If
                        If rec.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", rec.TermsRef_FullName))
                            sqlLine &= ",TermsRef_FullName"
                            sqlLine1 &= ",:TermsRef_FullName"
                        End If
                        If rec.DueDate <> "" Then
                            ' DueDate is parsed with the current culture, like the other insert
                            ' dates.
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(rec.DueDate)))
                            sqlLine &= ",DueDate"
                            sqlLine1 &= ",:DueDate"
                        End If
                        If rec.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", rec.SalesRepRef_ListID))
                            sqlLine &= ",SalesRepRef_ListID"
                            sqlLine1 &= ",:SalesRepRef_ListID"
                        End If
                        If rec.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", rec.SalesRepRef_FullName))
                            sqlLine &= ",SalesRepRef_FullName"
                            sqlLine1 &= ",:SalesRepRef_FullName"
                        End If
                        If rec.FOB <> "" Then
                            ' FOB is inserted as free text.
                            .Parameters.Add(New OracleParameter("FOB", rec.FOB))
                            sqlLine &= ",FOB"
                            sqlLine1 &= ",:FOB"
                        End If
                        If rec.ShipDate <> "" Then
                            ' ShipDate uses the same parsing as the other dates. A date-only value
                            ' becomes midnight.
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(rec.ShipDate)))
                            sqlLine &= ",ShipDate"
                            sqlLine1 &= ",:ShipDate"
                        End If
                        If rec.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", rec.ShipMethodRef_ListID))
                            sqlLine &= ",ShipMethodRef_ListID"
                            sqlLine1 &= ",:ShipMethodRef_ListID"
                        End If
                        If rec.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", rec.ShipMethodRef_FullName))
                            sqlLine &= ",ShipMethodRef_FullName"
                            sqlLine1 &= ",:ShipMethodRef_FullName"
                        End If
                        If rec.Subtotal <> "" Then
                            ' Amounts on insert follow the same culture-dependent decimal parsing
                            ' as on update.
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(rec.Subtotal)))
                            ' Subtotal joins the column list with its comma, followed by its
                            ' placeholder, so its slot in both lists matches its parameter
                            ' position.
                            sqlLine &= ",Subtotal"
                            sqlLine1 &= ",:Subtotal"
                        End If
                        If rec.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", rec.ItemSalesTaxRef_ListID))
                            sqlLine &= ",ItemSalesTaxRef_ListID"
                            sqlLine1 &= ",:ItemSalesTaxRef_ListID"
                        End If
                        If rec.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", rec.ItemSalesTaxRef_FullName))
                            sqlLine &= ",ItemSalesTaxRef_FullName"
                            sqlLine1 &= ",:ItemSalesTaxRef_FullName"
                        End If
                        If rec.SalesTaxPercentage <> "" Then
                            ' SalesTaxPercentage is inserted as the number given, with no scaling
                            ' to a fraction.
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(rec.SalesTaxPercentage)))
                            sqlLine &= ",SalesTaxPercentage"
                            sqlLine1 &= ",:SalesTaxPercentage"
                        End If
                        If rec.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(rec.SalesTaxTotal)))
                            sqlLine &= ",SalesTaxTotal"
                            sqlLine1 &= ",:SalesTaxTotal"
                        End If
                        If rec.AppliedAmount <> "" Then
                            ' AppliedAmount and the balance amounts below are parsed separately.
                            ' Any one that fails to parse skips the whole insert.
                            .Parameters.Add(New OracleParameter("AppliedAmount", Convert.ToDecimal(rec.AppliedAmount)))
                            sqlLine &= ",AppliedAmount"
                            sqlLine1 &= ",:AppliedAmount"
                        End If
                        If rec.BalanceRemaining <> "" Then
                            .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(rec.BalanceRemaining)))
                            sqlLine &= ",BalanceRemaining"
                            sqlLine1 &= ",:BalanceRemaining"
                        End If
                        If rec.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", rec.CurrencyRef_ListID))
                            sqlLine &= ",CurrencyRef_ListID"
                            sqlLine1 &= ",:CurrencyRef_ListID"
                        End If
                        If rec.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", rec.CurrencyRef_FullName))
                            sqlLine &= ",CurrencyRef_FullName"
                            sqlLine1 &= ",:CurrencyRef_FullName"
                        End If
                        If rec.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed under the current culture. A rate written
                            ' with the other decimal mark can parse to a different value or throw.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(rec.ExchangeRate)))
                            sqlLine &= ",ExchangeRate"
                            sqlLine1 &= ",:ExchangeRate"
                        End If
                        If rec.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("BalRemainingInHomeCurrency", Convert.ToDecimal(rec.BalRemainingInHomeCurrency)))
                            sqlLine &= ",BalRemainingInHomeCurrency"
                            sqlLine1 &= ",:BalRemainingInHomeCurrency"
                        End If
                        If rec.Memo <> "" Then
                            ' Memo is inserted unchanged. Text longer than the column allows makes
                            ' the database reject the whole row.
                            .Parameters.Add(New OracleParameter("Memo", rec.Memo))
                            sqlLine &= ",Memo"
                            sqlLine1 &= ",:Memo"
                        End If
                        If rec.IsPaid <> "" Then
                            ' IsPaid is inserted as text, like the other flags.
                            .Parameters.Add(New OracleParameter("IsPaid", rec.IsPaid))
                            sqlLine &= ",IsPaid"
                            sqlLine1 &= ",:IsPaid"
                        End If
                        If rec.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", rec.CustomerMsgRef_ListID))
                            sqlLine &= ",CustomerMsgRef_ListID"
                            sqlLine1 &= ",:CustomerMsgRef_ListID"
                        End If
                        If rec.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", rec.CustomerMsgRef_FullName))
                            sqlLine &= ",CustomerMsgRef_FullName"
                            sqlLine1 &= ",:CustomerMsgRef_FullName"
                        End If
                        If rec.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", rec.IsToBePrinted))
                            sqlLine &= ",IsToBePrinted"
                            sqlLine1 &= ",:IsToBePrinted"
                        End If
                        If rec.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", rec.IsToBeEmailed))
                            sqlLine &= ",IsToBeEmailed"
                            sqlLine1 &= ",:IsToBeEmailed"
                        End If
                        If rec.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", rec.IsTaxIncluded))
                            sqlLine &= ",IsTaxIncluded"
                            sqlLine1 &= ",:IsTaxIncluded"
                        End If
                        If rec.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", rec.CustSalesTaxCodeRef_ListID))
                            sqlLine &= ",CustSalesTaxCodeRef_ListID"
                            sqlLine1 &= ",:CustSalesTaxCodeRef_ListID"
                        End If
                        If rec.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", rec.CustSalesTaxCodeRef_FullName))
                            sqlLine &= ",CustSalesTaxCodeRef_FullName"
                            sqlLine1 &= ",:CustSalesTaxCodeRef_FullName"
                        End If
                        If rec.SuggestedDiscountAmount <> "" Then
                            ' SuggestedDiscountAmount is parsed as a decimal. A blank value leaves
                            ' the column out of the row.
                            .Parameters.Add(New OracleParameter("SuggestedDiscountAmount", Convert.ToDecimal(rec.SuggestedDiscountAmount)))
                            sqlLine &= ",SuggestedDiscountAmount"
                            sqlLine1 &= ",:SuggestedDiscountAmount"
                        End If
                        If rec.SuggestedDiscountDate <> "" Then
                            ' SuggestedDiscountDate is parsed as a date. A date-only value becomes
                            ' midnight.
                            .Parameters.Add(New OracleParameter("SuggestedDiscountDate", Convert.ToDateTime(rec.SuggestedDiscountDate)))
                            sqlLine &= ",SuggestedDiscountDate"
                            sqlLine1 &= ",:SuggestedDiscountDate"
                        End If
                        If rec.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", rec.Other))
                            sqlLine &= ",Other"
                            sqlLine1 &= ",:Other"
                        End If
                        If rec.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as text with no format check.
                            .Parameters.Add(New OracleParameter("ExternalGUID", rec.ExternalGUID))
                            sqlLine &= ",ExternalGUID"
                            sqlLine1 &= ",:ExternalGUID"
                        End If

                        ' Unlike the fields above, all fifteen custom fields are always named in
                        ' the insert, with DBNull bound when a field is empty. The invoice table
                        ' must therefore have every column from CustomField1 to CustomField15 for
                        ' any insert to succeed. A new row gets NULL in an empty custom field
                        ' rather than a column default. The update path sets a custom field only
                        ' when it has a value.
                        If rec.CustomField1 <> "" Then
                            ' As a worked example, a record with CustomField1 set to "A" and the
                            ' other fourteen blank binds "A" first and then fourteen DBNull
                            ' values, in order from CustomField1 to CustomField15.
                            .Parameters.Add(New OracleParameter("CustomField1", rec.CustomField1))
                        Else
                            ' Convert.DBNull is DBNull.Value, which the provider sends as a
                            ' database NULL.
                            .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                        End If
                        ' These two appends sit outside the If, so the column and its placeholder
                        ' go in whichever branch ran above. That keeps one parameter per name in
                        ' both lists.
                        sqlLine &= ",CustomField1"
                        sqlLine1 &= ",:CustomField1"
                        If rec.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", rec.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField2"
                        sqlLine1 &= ",:CustomField2"
                        If rec.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", rec.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField3"
                        sqlLine1 &= ",:CustomField3"
                        If rec.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", rec.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField4"
                        sqlLine1 &= ",:CustomField4"
                        If rec.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", rec.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField5"
                        sqlLine1 &= ",:CustomField5"
                        If rec.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", rec.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField6"
                        sqlLine1 &= ",:CustomField6"
                        If rec.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", rec.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField7"
                        sqlLine1 &= ",:CustomField7"
                        If rec.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", rec.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField8"
                        sqlLine1 &= ",:CustomField8"
                        If rec.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", rec.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField9"
                        sqlLine1 &= ",:CustomField9"
                        If rec.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", rec.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField10"
                        sqlLine1 &= ",:CustomField10"
                        If rec.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", rec.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField11"
                        sqlLine1 &= ",:CustomField11"
                        If rec.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", rec.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField12"
                        sqlLine1 &= ",:CustomField12"
                        If rec.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", rec.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField13"
                        sqlLine1 &= ",:CustomField13"
                        If rec.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", rec.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField14"
                        sqlLine1 &= ",:CustomField14"
                        If rec.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", rec.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                        End If
                        sqlLine &= ",CustomField15"
                        sqlLine1 &= ",:CustomField15"

                        ' Advanced Settings
                        If rec.UserData <> "" Then
                            ' UserData is included only when the record carries some. Otherwise
                            ' the column is left out of the insert.
                            .Parameters.Add(New OracleParameter("UserData", rec.UserData))
                            ' UserData comes after the fifteen custom fields in both lists and in
                            ' the parameters, so it occupies the next position after
                            ' CustomField15.
                            sqlLine &= ",UserData"
                            sqlLine1 &= ",:UserData"
                        End If

                        ' On insert, LSData is written only under this setting, using the same
                        ' QBAdded and QBUpdated rule as the update. Otherwise the column is not
                        ' named, and the row gets whatever the table gives it.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' On insert, a TimeCreated later than TimeModified matches neither
                            ' test. LSData is then left out of both lists, and the row gets what
                            ' the table supplies.
                            If System.DateTime.Parse(rec.TimeCreated) = System.DateTime.Parse(rec.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sqlLine &= ",LSData"
                                sqlLine1 &= ",:LSData"
                            ElseIf System.DateTime.Parse(rec.TimeCreated) < System.DateTime.Parse(rec.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sqlLine &= ",LSData"
                                sqlLine1 &= ",:LSData"
                            End If
                        End If

                        ' As a worked example, with TxnID, TimeCreated and the custom fields
                        ' present, the text becomes "INSERT INTO invoice (
                        ' TxnID,TimeCreated,CustomField1,...,CustomField15 ) VALUES (
                        ' :TxnID,:TimeCreated,:CustomField1,...,:CustomField15 )".
                        sql &= sqlLine & " ) VALUES ( " & sqlLine1 & " )"

                        ' Here the connection is attached to a statement assembled in sql, unlike
                        ' the update, which used sqlLine.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' As with the update, the number returned is not read. gRowsAdded rises only
                    ' because this call did not throw.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' As with updates, this count rises only after a successful execute.
                    gRowsAdded += 1
                End If

                ' Progress reports added plus updated rows against gtotalRecord. Failed records
                ' are not counted, so the reported figure can end below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only for invoices whose own row was written, because these
                ' lines follow the execute inside the Try. A record that threw adds nothing to
                ' them, even though the child passes below still walk its children.
                linkedtxnCount += rec.linkedTxnList.Count
                ' The line total is added only after the invoice row and RecordEvent succeed. A
                ' record that failed earlier contributes nothing, even though its lines are still
                ' written in the next pass.
                invoiceLineRetCount += rec.invoiceLineRetList.Count
                ' Group totals are summed the same way, counting groups and not the lines nested
                ' inside them.
                invoiceLineGroupRetCount += rec.invoiceLineGroupRetList.Count

            Catch ex As Exception
                ' The log line includes the TxnID so the failing invoice can be found. NewError
                ' records the same message against TableNameQB.
                glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & rec.TxnID & ". " & ex.Message, gMyName, False)
                ' NewError receives only the exception message, without the TxnID. Only the log
                ' line above ties the error to a particular invoice.
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                ' The command disposed here is whichever one was last assigned. That is the lookup
                ' command when ExecuteScalar failed, or the partly built update or insert command
                ' when a parse or execute failed.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try
        Next

        ' Child rows are written only after every invoice row, and each child kind gets its own
        ' full pass over the list. Each pass visits every invoice in _invoiceList, including any
        ' whose invoice row failed above.
        If gSupportSubTablesPopulate = True Then

            ' linkedtxn table
            For Each rec In _invoiceList

                ' An invoice with no linked transactions is skipped entirely, including the
                ' delete. Any rows already stored for it in linkedtxnret stay as they are.
                If rec.linkedTxnList.Count > 0 Then

                    ' Each invoice's linked transactions run inside one Try. A failure ends this
                    ' invoice's links but not the pass.
                    Try

                        ' In the child passes, cancel is checked only for invoices that have
                        ' children to write. Invoices already handled in this pass keep their new
                        ' rows.
                        If gCancel = True Then
                            ' A cancel here leaves the line item and group passes unrun as well,
                            ' because the Return exits the whole method.
                            RaiseEvent CancelEvent()
                            ' Invoices handled earlier in this pass keep their
                            ' deleted-and-reinserted links. Invoices after this one keep their old
                            ' rows.
                            Return
                        End If

                        ' This invoice's existing linked transactions are removed first, so a
                        ' rerun replaces the set instead of adding to it. No transaction is opened
                        ' in this method. If an insert below throws, this invoice keeps only the
                        ' rows inserted before the failure.
                        DeleteChildRecordFromDB("linkedtxnret", rec.TxnID)

                        ' ChildTableEvent names the child table now being written. The call with
                        ' "" after the inner loop marks the end of this invoice's rows.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' StatusEvent follows ChildTableEvent, so a listener hears which child
                        ' table is active before the status text.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' This counts within one invoice's children and restarts at 0 for each
                        ' invoice.
                        Dim linkedTxnRetCount As Long = 0

                        ' Links are inserted in list order, each with its own command. No
                        ' statement covers more than one link.
                        For Each subrec In rec.linkedTxnList

                            ' The counter restarts for each invoice while the total stays fixed.
                            ' For example, invoices with 2 and 3 links give ChildRecordEvent calls
                            ' of (1,5), (2,5), (1,5), (2,5), (3,5).
                            linkedTxnRetCount = linkedTxnRetCount + 1

                            ' This reports the position within this invoice's children. The second
                            ' argument is the running total gathered in the first loop.
                            RaiseEvent ChildRecordEvent(linkedTxnRetCount, linkedtxnCount)

                            ' Both lists are cleared for each link, so no column from the previous
                            ' link's statement carries over.
                            sqlLine = ""
                            sqlLine1 = ""

                            ' sql is reassigned here, so the text built for the previous link is
                            ' discarded.
                            sql = "INSERT INTO linkedtxnret ( "

                            ' A new command is made per link. The previous one was disposed after
                            ' its execute.
                            commandOracle = New OracleCommand

                            With commandOracle
                                ' The new command's collection is empty, so the first Add is
                                ' position one.
                                .Parameters.Clear()
                                ' Each child insert follows the invoice insert pattern. Empty
                                ' fields are left out, and each Add happens in the same step as
                                ' its column and placeholder, which keeps positional binding in
                                ' order.
                                If subrec.TxnID <> "" Then
                                    ' This is the child's own TxnID field. The invoice's TxnID is
                                    ' used only for the delete above and the log text in the
                                    ' Catch.
                                    .Parameters.Add(New OracleParameter("TxnID", subrec.TxnID))
                                    sqlLine &= "TxnID"
                                    sqlLine1 &= ":TxnID"
                                End If
                                If subrec.TxnType <> "" Then
                                    ' TxnType is inserted as the text received.
                                    .Parameters.Add(New OracleParameter("TxnType", subrec.TxnType))
                                    sqlLine &= ",TxnType"
                                    sqlLine1 &= ",:TxnType"
                                End If
                                If subrec.TxnDate <> "" Then
                                    ' The linked transaction date is parsed with the current
                                    ' culture. An unreadable date throws and ends this invoice's
                                    ' pass.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(subrec.TxnDate)))
                                    sqlLine &= ",TxnDate"
                                    sqlLine1 &= ",:TxnDate"
                                End If
                                If subrec.RefNumber <> "" Then
                                    ' The link's RefNumber is inserted as text.
                                    .Parameters.Add(New OracleParameter("RefNumber", subrec.RefNumber))
                                    sqlLine &= ",RefNumber"
                                    sqlLine1 &= ",:RefNumber"
                                End If
                                If subrec.LinkType <> "" Then
                                    ' LinkType is inserted as text, with no check against a fixed
                                    ' set of values.
                                    .Parameters.Add(New OracleParameter("LinkType", subrec.LinkType))
                                    sqlLine &= ",LinkType"
                                    sqlLine1 &= ",:LinkType"
                                End If
                                If subrec.Amount <> "" Then
                                    ' Amount is parsed with Convert.ToDecimal under the current
                                    ' culture. A failure ends this invoice's remaining links.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(subrec.Amount)))
                                    sqlLine &= ",Amount"
                                    sqlLine1 &= ",:Amount"
                                End If
                                ' PARENT_IDKEY is taken from the child record as given. Nothing in
                                ' this method fills it from rec.TxnID.
                                If subrec.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", subrec.PARENT_IDKEY))
                                    ' PARENT_IDKEY follows Amount in both lists, so its parameter
                                    ' must also follow Amount's.
                                    sqlLine &= ",PARENT_IDKEY"
                                    sqlLine1 &= ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is left out. Any other value, including 0, is written.
                                If subrec.SeqNum <> -1 Then
                                    ' The sequence number is bound as its text form, for the
                                    ' database to convert into the column's type.
                                    .Parameters.Add(New OracleParameter("SeqNum", subrec.SeqNum.ToString))
                                    ' SeqNum is the last column when present, so its parameter is
                                    ' the last one added.
                                    sqlLine &= ",SeqNum"
                                    sqlLine1 &= ",:SeqNum"
                                End If

                                ' As a worked example, a link with TxnID, TxnType and SeqNum 2
                                ' gives "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES
                                ' ( :TxnID,:TxnType,:SeqNum )", with "2" bound last.
                                sql &= sqlLine & " ) VALUES ( " & sqlLine1 & " )"

                                ' The connection is attached once the statement text is complete,
                                ' as on the invoice paths.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' Each link is a separate statement. A failure here leaves the links
                            ' already inserted for this invoice in place.
                            commandOracle.ExecuteNonQuery()
                            ' This Dispose runs only after a successful execute, because a throw
                            ' jumps straight to the Catch.
                            commandOracle.Dispose()

                        Next

                        ' This end-of-table signal is raised only when every link of the invoice
                        ' went in. After a failure, control jumps to the Catch and no
                        ' ChildTableEvent("") follows for that invoice.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure stops only the remaining linked transactions of this invoice.
                        ' The pass goes on to the next invoice.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & rec.TxnID & ". " & ex.Message, gMyName, False)
                        ' As in the invoice loop, the error record carries the message but not the
                        ' TxnID.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try

                End If
            Next

            ' invoicelineret table
            For Each rec In _invoiceList

                ' An invoice with no line items skips both the delete and the inserts, so any line
                ' items already stored for it remain.
                If rec.invoiceLineRetList.Count > 0 Then

                    ' The Try covers the delete and every insert for this invoice. One bad line
                    ' ends this invoice's line items only.
                    Try

                        ' This check runs once per invoice that has line items. A cancel here also
                        ' prevents the group pass.
                        If gCancel = True Then
                            ' CancelEvent is the last event this method raises after a cancel.
                            RaiseEvent CancelEvent()
                            ' Line items already rewritten in this pass stay. Invoices later in
                            ' the list keep their old lines.
                            Return
                        End If

                        ' This clears the invoice's line items keyed by its TxnID before the new
                        ' ones go in. It runs in its own pass, before the group pass that writes
                        ' the lines belonging to groups.
                        DeleteChildRecordFromDB("invoicelineret", rec.TxnID)

                        ' The table name raised here is "InvoiceLineRet", which differs in case
                        ' from the table name used in SQL.
                        RaiseEvent ChildTableEvent("InvoiceLineRet")
                        ' The status text names the same child kind as ChildTableEvent just before
                        ' it.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")

                        ' This per-invoice counter is the first argument of ChildRecordEvent and
                        ' restarts at 0 for each invoice.
                        Dim invoiceLineRetRetCount As Long = 0

                        ' Only the invoice's top-level lines are written here. Lines inside groups
                        ' are written in the group pass.
                        For Each subrec In rec.invoiceLineRetList

                            ' This counter reaches the size of the invoice's line list, while the
                            ' second event argument stays at the total over all written invoices.
                            invoiceLineRetRetCount = invoiceLineRetRetCount + 1

                            ' Line-item progress uses the per-invoice position against the total
                            ' from the first loop.
                            RaiseEvent ChildRecordEvent(invoiceLineRetRetCount, invoiceLineRetCount)

                            ' Both lists are reset per line, so each line builds its statement
                            ' from scratch.
                            sqlLine = ""
                            sqlLine1 = ""

                            ' Each line gets its own INSERT text, replacing the previous line's
                            ' text in sql.
                            sql = "INSERT INTO invoicelineret ( "

                            ' A new command is made per line.
                            commandOracle = New OracleCommand

                            With commandOracle
                                ' Clearing leaves the new command's collection empty before the
                                ' first Add.
                                .Parameters.Clear()
                                ' TxnLineID is the only column added without a leading comma, so
                                ' this block must stay first.
                                If subrec.TxnLineID <> "" Then
                                    ' The line's TxnLineID is inserted as the text received.
                                    .Parameters.Add(New OracleParameter("TxnLineID", subrec.TxnLineID))
                                    sqlLine &= "TxnLineID"
                                    sqlLine1 &= ":TxnLineID"
                                End If
                                ' Item references follow the pairwise rule: ListID and FullName
                                ' are each written only when present.
                                If subrec.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", subrec.ItemRef_ListID))
                                    sqlLine &= ",ItemRef_ListID"
                                    sqlLine1 &= ",:ItemRef_ListID"
                                End If
                                If subrec.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", subrec.ItemRef_FullName))
                                    sqlLine &= ",ItemRef_FullName"
                                    sqlLine1 &= ",:ItemRef_FullName"
                                End If
                                If subrec.Desc <> "" Then
                                    ' The Desc field is stored in a column named Description. DESC
                                    ' is an Oracle reserved word and cannot be used as a plain
                                    ' column name.
                                    .Parameters.Add(New OracleParameter("Description", subrec.Desc))
                                    sqlLine &= ",Description"
                                    sqlLine1 &= ",:Description"
                                End If
                                If subrec.Quantity <> "" Then
                                    ' Quantities are parsed as decimals with the current culture.
                                    ' Text that does not parse throws and ends this invoice's line
                                    ' items.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(subrec.Quantity)))
                                    ' Quantity takes its slot after Description when both are
                                    ' present.
                                    sqlLine &= ",Quantity"
                                    sqlLine1 &= ",:Quantity"
                                End If
                                If subrec.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is inserted as text.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", subrec.UnitOfMeasure))
                                    sqlLine &= ",UnitOfMeasure"
                                    sqlLine1 &= ",:UnitOfMeasure"
                                End If
                                If subrec.OverrideUOMSetRef_ListID <> "" Then
                                    ' Override unit-of-measure set references follow the pairwise
                                    ' rule.
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", subrec.OverrideUOMSetRef_ListID))
                                    sqlLine &= ",OverrideUOMSetRef_ListID"
                                    sqlLine1 &= ",:OverrideUOMSetRef_ListID"
                                End If
                                If subrec.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", subrec.OverrideUOMSetRef_FullName))
                                    sqlLine &= ",OverrideUOMSetRef_FullName"
                                    sqlLine1 &= ",:OverrideUOMSetRef_FullName"
                                End If
                                If subrec.Rate <> "" Then
                                    ' Rate and RatePercent are separate optional columns, and a
                                    ' line may supply either, both or neither. Each is parsed as a
                                    ' decimal under the current culture.
                                    .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(subrec.Rate)))
                                    sqlLine &= ",Rate"
                                    sqlLine1 &= ",:Rate"
                                End If
                                If subrec.RatePercent <> "" Then
                                    ' The percent is stored as given. For example, "15" stays 15,
                                    ' not 0.15.
                                    .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(subrec.RatePercent)))
                                    sqlLine &= ",RatePercent"
                                    sqlLine1 &= ",:RatePercent"
                                End If
                                If subrec.ClassRef_ListID <> "" Then
                                    ' Line class references are written independently of the
                                    ' invoice's class reference.
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", subrec.ClassRef_ListID))
                                    sqlLine &= ",ClassRef_ListID"
                                    sqlLine1 &= ",:ClassRef_ListID"
                                End If
                                If subrec.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", subrec.ClassRef_FullName))
                                    sqlLine &= ",ClassRef_FullName"
                                    sqlLine1 &= ",:ClassRef_FullName"
                                End If
                                If subrec.Amount <> "" Then
                                    ' Amount is parsed as a decimal. Nothing here checks it
                                    ' against Quantity times Rate.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(subrec.Amount)))
                                    sqlLine &= ",Amount"
                                    sqlLine1 &= ",:Amount"
                                End If
                                If subrec.TaxAmount <> "" Then
                                    ' TaxAmount is parsed as a decimal under the current culture.
                                    .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(subrec.TaxAmount)))
                                    sqlLine &= ",TaxAmount"
                                    sqlLine1 &= ",:TaxAmount"
                                End If
                                If subrec.InvSiteRef_ListID <> "" Then
                                    ' Inventory site references follow the pairwise rule.
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", subrec.InvSiteRef_ListID))
                                    sqlLine &= ",InvSiteRef_ListID"
                                    sqlLine1 &= ",:InvSiteRef_ListID"
                                End If
                                If subrec.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", subrec.InvSiteRef_FullName))
                                    sqlLine &= ",InvSiteRef_FullName"
                                    sqlLine1 &= ",:InvSiteRef_FullName"
                                End If
                                If subrec.InvSiteLocRef_ListID <> "" Then
                                    ' Site location references follow the pairwise rule.
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", subrec.InvSiteLocRef_ListID))
                                    sqlLine &= ",InvSiteLocRef_ListID"
                                    sqlLine1 &= ",:InvSiteLocRef_ListID"
                                End If
                                If subrec.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", subrec.InvSiteLocRef_FullName))
                                    sqlLine &= ",InvSiteLocRef_FullName"
                                    sqlLine1 &= ",:InvSiteLocRef_FullName"
                                End If
                                If subrec.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are separate text columns, and
                                    ' each is written only when present.
                                    .Parameters.Add(New OracleParameter("SerialNumber", subrec.SerialNumber))
                                    sqlLine &= ",SerialNumber"
                                    sqlLine1 &= ",:SerialNumber"
                                End If
                                If subrec.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", subrec.LotNumber))
                                    sqlLine &= ",LotNumber"
                                    sqlLine1 &= ",:LotNumber"
                                End If
                                If subrec.ServiceDate <> "" Then
                                    ' The service date is parsed with the current culture, like
                                    ' the invoice dates.
                                    .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(subrec.ServiceDate)))
                                    ' ServiceDate becomes midnight when the text carries no time.
                                    sqlLine &= ",ServiceDate"
                                    sqlLine1 &= ",:ServiceDate"
                                End If
                                If subrec.SalesTaxCodeRef_ListID <> "" Then
                                    ' Line sales tax code references follow the pairwise rule.
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", subrec.SalesTaxCodeRef_ListID))
                                    sqlLine &= ",SalesTaxCodeRef_ListID"
                                    sqlLine1 &= ",:SalesTaxCodeRef_ListID"
                                End If
                                If subrec.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", subrec.SalesTaxCodeRef_FullName))
                                    sqlLine &= ",SalesTaxCodeRef_FullName"
                                    sqlLine1 &= ",:SalesTaxCodeRef_FullName"
                                End If
                                If subrec.IsTaxable <> "" Then
                                    ' IsTaxable is passed as the text received, not as a Boolean.
                                    .Parameters.Add(New OracleParameter("IsTaxable", subrec.IsTaxable))
                                    ' IsTaxable takes its slot after the sales tax code columns.
                                    sqlLine &= ",IsTaxable"
                                    sqlLine1 &= ",:IsTaxable"
                                End If
                                If subrec.Other1 <> "" Then
                                    ' Other1 and Other2 are inserted as free text.
                                    .Parameters.Add(New OracleParameter("Other1", subrec.Other1))
                                    sqlLine &= ",Other1"
                                    sqlLine1 &= ",:Other1"
                                End If
                                If subrec.Other2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other2", subrec.Other2))
                                    sqlLine &= ",Other2"
                                    sqlLine1 &= ",:Other2"
                                End If
                                If subrec.LinkToTxn_TxnID <> "" Then
                                    ' The LinkToTxn columns are written only when present, each on
                                    ' its own.
                                    .Parameters.Add(New OracleParameter("LinkToTxn_TxnID", subrec.LinkToTxn_TxnID))
                                    sqlLine &= ",LinkToTxn_TxnID"
                                    sqlLine1 &= ",:LinkToTxn_TxnID"
                                End If
                                If subrec.LinkToTxn_TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkToTxn_TxnLineID", subrec.LinkToTxn_TxnLineID))
                                    sqlLine &= ",LinkToTxn_TxnLineID"
                                    sqlLine1 &= ",:LinkToTxn_TxnLineID"
                                End If
                                ' As on the invoice, all fifteen custom fields are always named on
                                ' line items, with NULL bound when a field is empty.
                                If subrec.CustomField1 <> "" Then
                                    ' The line's custom fields follow the same "value or DBNull"
                                    ' pattern as the invoice insert, in order from 1 to 15.
                                    .Parameters.Add(New OracleParameter("CustomField1", subrec.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                ' These appends sit outside the If, so each custom column is named
                                ' whether a value or DBNull was bound.
                                sqlLine &= ",CustomField1"
                                sqlLine1 &= ",:CustomField1"
                                If subrec.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", subrec.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField2"
                                sqlLine1 &= ",:CustomField2"
                                If subrec.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", subrec.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField3"
                                sqlLine1 &= ",:CustomField3"
                                If subrec.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", subrec.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField4"
                                sqlLine1 &= ",:CustomField4"
                                If subrec.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", subrec.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField5"
                                sqlLine1 &= ",:CustomField5"
                                If subrec.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", subrec.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField6"
                                sqlLine1 &= ",:CustomField6"
                                If subrec.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", subrec.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField7"
                                sqlLine1 &= ",:CustomField7"
                                If subrec.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", subrec.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField8"
                                sqlLine1 &= ",:CustomField8"
                                If subrec.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", subrec.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField9"
                                sqlLine1 &= ",:CustomField9"
                                If subrec.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", subrec.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField10"
                                sqlLine1 &= ",:CustomField10"
                                If subrec.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", subrec.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField11"
                                sqlLine1 &= ",:CustomField11"
                                If subrec.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", subrec.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField12"
                                sqlLine1 &= ",:CustomField12"
                                If subrec.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", subrec.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField13"
                                sqlLine1 &= ",:CustomField13"
                                If subrec.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", subrec.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField14"
                                sqlLine1 &= ",:CustomField14"
                                If subrec.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", subrec.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField15"
                                sqlLine1 &= ",:CustomField15"

                                ' PARENT_IDKEY comes after the fifteen custom fields in both
                                ' lists, so its parameter is added after theirs.
                                If subrec.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", subrec.PARENT_IDKEY))
                                    sqlLine &= ",PARENT_IDKEY"
                                    sqlLine1 &= ",:PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when the line carries one.
                                ' Top-level lines without it leave the column out.
                                If subrec.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY follows PARENT_IDKEY in both lists when
                                    ' present.
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", subrec.GroupPARENT_IDKEY))
                                    sqlLine &= ",GroupPARENT_IDKEY"
                                    sqlLine1 &= ",:GroupPARENT_IDKEY"
                                End If
                                ' The same -1 rule for SeqNum applies to line items.
                                If subrec.SeqNum <> -1 Then
                                    ' SeqNum is bound as text and is the last column when present.
                                    .Parameters.Add(New OracleParameter("SeqNum", subrec.SeqNum.ToString))
                                    sqlLine &= ",SeqNum"
                                    sqlLine1 &= ",:SeqNum"
                                End If

                                ' The statement is assembled once all columns and placeholders are
                                ' in, with parameters already added in matching order.
                                sql &= sqlLine & " ) VALUES ( " & sqlLine1 & " )"

                                ' The connection is attached once the statement text is complete.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' Each line is a separate statement. Lines inserted before a failure
                            ' stay in the table.
                            commandOracle.ExecuteNonQuery()
                            ' This Dispose is reached only on success.
                            commandOracle.Dispose()

                        Next

                        ' This end-of-table signal is skipped when any line of this invoice
                        ' failed, because the Catch takes over.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The log line names the invoice's TxnID, not the line that failed.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & rec.TxnID & ". " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try

                End If
            Next

            ' invoicelinegroupret table
            For Each rec In _invoiceList

                ' An invoice with no line groups skips both the delete and the inserts, so any
                ' groups already stored for it remain.
                If rec.invoiceLineGroupRetList.Count > 0 Then

                    Try

                        ' This cancel check runs per invoice, so a cancel never stops partway
                        ' through one invoice's groups.
                        If gCancel = True Then
                            ' This check runs once per invoice with groups, so groups already
                            ' written for earlier invoices stay.
                            RaiseEvent CancelEvent()
                            ' Returning here ends the method. This is the last pass, so no other
                            ' pass is skipped.
                            Return
                        End If

                        ' This clears the invoice's groups by its TxnID. Their line items are
                        ' cleared separately, per group, further down.
                        DeleteChildRecordFromDB("invoicelinegroupret", rec.TxnID)

                        ' The table name raised here is "InvoiceLineGroupRet".
                        RaiseEvent ChildTableEvent("InvoiceLineGroupRet")
                        ' The status text matches the child kind just raised.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")

                        ' This counter restarts at 0 for each invoice's groups.
                        Dim invoiceLineGroupRetRetCount As Long = 0

                        For Each subrec In rec.invoiceLineGroupRetList

                            ' This counts groups within one invoice and restarts for each invoice.
                            invoiceLineGroupRetRetCount = invoiceLineGroupRetRetCount + 1

                            ' Progress here counts groups only. Their inner lines raise no
                            ' progress event.
                            RaiseEvent ChildRecordEvent(invoiceLineGroupRetRetCount, invoiceLineGroupRetCount)

                            ' Both lists are reset per group, so each group's statement starts
                            ' empty.
                            sqlLine = ""
                            sqlLine1 = ""

                            ' sql is reassigned for each group. A nested line below reassigns it
                            ' again.
                            sql = "INSERT INTO invoicelinegroupret ( "

                            ' A new command is made per group.
                            commandOracle = New OracleCommand

                            With commandOracle
                                ' The first Add below fills position one.
                                .Parameters.Clear()
                                ' TxnLineID opens the group's column list with no comma, so this
                                ' block must stay first.
                                If subrec.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", subrec.TxnLineID))
                                    sqlLine &= "TxnLineID"
                                    sqlLine1 &= ":TxnLineID"
                                End If
                                If subrec.ItemGroupRef_ListID <> "" Then
                                    ' Item group references follow the pairwise ListID and
                                    ' FullName rule.
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", subrec.ItemGroupRef_ListID))
                                    sqlLine &= ",ItemGroupRef_ListID"
                                    sqlLine1 &= ",:ItemGroupRef_ListID"
                                End If
                                If subrec.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", subrec.ItemGroupRef_FullName))
                                    sqlLine &= ",ItemGroupRef_FullName"
                                    sqlLine1 &= ",:ItemGroupRef_FullName"
                                End If
                                If subrec.Desc <> "" Then
                                    ' As on line items, Desc goes to the Description column
                                    ' because DESC is reserved in Oracle.
                                    .Parameters.Add(New OracleParameter("Description", subrec.Desc))
                                    sqlLine &= ",Description"
                                    sqlLine1 &= ",:Description"
                                End If
                                If subrec.Quantity <> "" Then
                                    ' The group Quantity is parsed as a decimal under the current
                                    ' culture.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(subrec.Quantity)))
                                    sqlLine &= ",Quantity"
                                    sqlLine1 &= ",:Quantity"
                                End If
                                If subrec.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is inserted as text.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", subrec.UnitOfMeasure))
                                    sqlLine &= ",UnitOfMeasure"
                                    sqlLine1 &= ",:UnitOfMeasure"
                                End If
                                If subrec.OverrideUOMSetRef_ListID <> "" Then
                                    ' Override unit-of-measure set references follow the pairwise
                                    ' rule on groups too.
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", subrec.OverrideUOMSetRef_ListID))
                                    sqlLine &= ",OverrideUOMSetRef_ListID"
                                    sqlLine1 &= ",:OverrideUOMSetRef_ListID"
                                End If
                                If subrec.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", subrec.OverrideUOMSetRef_FullName))
                                    sqlLine &= ",OverrideUOMSetRef_FullName"
                                    sqlLine1 &= ",:OverrideUOMSetRef_FullName"
                                End If
                                If subrec.IsPrintItemsInGroup <> "" Then
                                    ' Unlike the other flags, which go in as text, this one is
                                    ' converted with Convert.ToBoolean. That call accepts only
                                    ' "True" or "False" in any letter case, with surrounding
                                    ' spaces allowed. Text such as "1" or "yes" throws, and that
                                    ' ends this invoice's group pass, so its remaining groups are
                                    ' not written.
                                    .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", Convert.ToBoolean(subrec.IsPrintItemsInGroup)))
                                    sqlLine &= ",IsPrintItemsInGroup"
                                    sqlLine1 &= ",:IsPrintItemsInGroup"
                                End If
                                If subrec.TotalAmount <> "" Then
                                    ' The group total is parsed as a decimal with the current
                                    ' culture.
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(subrec.TotalAmount)))
                                    ' TotalAmount takes its slot after IsPrintItemsInGroup, and
                                    ' before the custom fields.
                                    sqlLine &= ",TotalAmount"
                                    sqlLine1 &= ",:TotalAmount"
                                End If

                                ' The fifteen custom fields are always named on group rows, with
                                ' NULL bound when a field is empty.
                                If subrec.CustomField1 <> "" Then
                                    ' The group's custom fields use the same "value or DBNull"
                                    ' pattern, from 1 to 15.
                                    .Parameters.Add(New OracleParameter("CustomField1", subrec.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                ' These appends run in both branches, so every group row names all
                                ' fifteen custom columns.
                                sqlLine &= ",CustomField1"
                                sqlLine1 &= ",:CustomField1"
                                If subrec.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", subrec.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField2"
                                sqlLine1 &= ",:CustomField2"
                                If subrec.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", subrec.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField3"
                                sqlLine1 &= ",:CustomField3"
                                If subrec.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", subrec.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField4"
                                sqlLine1 &= ",:CustomField4"
                                If subrec.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", subrec.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField5"
                                sqlLine1 &= ",:CustomField5"
                                If subrec.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", subrec.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField6"
                                sqlLine1 &= ",:CustomField6"
                                If subrec.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", subrec.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField7"
                                sqlLine1 &= ",:CustomField7"
                                If subrec.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", subrec.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField8"
                                sqlLine1 &= ",:CustomField8"
                                If subrec.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", subrec.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField9"
                                sqlLine1 &= ",:CustomField9"
                                If subrec.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", subrec.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField10"
                                sqlLine1 &= ",:CustomField10"
                                If subrec.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", subrec.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField11"
                                sqlLine1 &= ",:CustomField11"
                                If subrec.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", subrec.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField12"
                                sqlLine1 &= ",:CustomField12"
                                If subrec.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", subrec.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField13"
                                sqlLine1 &= ",:CustomField13"
                                If subrec.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", subrec.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField14"
                                sqlLine1 &= ",:CustomField14"
                                If subrec.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", subrec.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                sqlLine &= ",CustomField15"
                                sqlLine1 &= ",:CustomField15"

                                ' PARENT_IDKEY comes after the custom fields in both lists.
                                If subrec.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", subrec.PARENT_IDKEY))
                                    sqlLine &= ",PARENT_IDKEY"
                                    sqlLine1 &= ",:PARENT_IDKEY"
                                End If
                                ' The same -1 rule for SeqNum applies to groups.
                                If subrec.SeqNum <> -1 Then
                                    ' SeqNum is bound as text and is the last group column when
                                    ' present.
                                    .Parameters.Add(New OracleParameter("SeqNum", subrec.SeqNum.ToString))
                                    sqlLine &= ",SeqNum"
                                    sqlLine1 &= ",:SeqNum"
                                End If

                                ' The group insert is assembled the same way as the other child
                                ' inserts.
                                sql &= sqlLine & " ) VALUES ( " & sqlLine1 & " )"

                                ' The connection is attached once the group text is complete.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' The group row is inserted before its line items. The items are then
                            ' cleared by the group's TxnLineID and reinserted from
                            ' subrec.invoiceLineRetList. That clearing runs for every group,
                            ' including a group with no items.
                            commandOracle.ExecuteNonQuery()
                            ' The group command is disposed before the nested lines reuse
                            ' commandOracle for their own commands.
                            commandOracle.Dispose()

                            ' invoicelineret table for linked to group
                            DeleteChildGroupRecordFromDB("invoicelineret", subrec.TxnLineID)

                            ' Lines inside a group go into the same invoicelineret table as the
                            ' invoice's top-level lines, with the same column handling. They are
                            ' cleared by the group's TxnLineID rather than the invoice's TxnID.
                            ' They raise no ChildRecordEvent, so progress in this pass counts
                            ' groups only.
                            For Each subrec1 In subrec.invoiceLineRetList

                                ' The lists are cleared for each nested line, discarding the
                                ' group's column text.
                                sqlLine = ""
                                ' sqlLine1 is reset with sqlLine, so the placeholders match this
                                ' line only.
                                sqlLine1 = ""

                                ' A nested line goes into invoicelineret, the same table the
                                ' top-level line pass writes.
                                sql = "INSERT INTO invoicelineret ( "

                                ' commandOracle now refers to the nested line's command. The
                                ' group's command was already disposed.
                                commandOracle = New OracleCommand

                                With commandOracle
                                    ' The new command starts empty, so this line's first Add is
                                    ' position one.
                                    .Parameters.Clear()
                                    ' TxnLineID is the first column of the nested line and takes
                                    ' no comma.
                                    If subrec1.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", subrec1.TxnLineID))
                                        sqlLine &= "TxnLineID"
                                        sqlLine1 &= ":TxnLineID"
                                    End If
                                    If subrec1.ItemRef_ListID <> "" Then
                                        ' Item references on nested lines follow the pairwise
                                        ' rule.
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", subrec1.ItemRef_ListID))
                                        sqlLine &= ",ItemRef_ListID"
                                        sqlLine1 &= ",:ItemRef_ListID"
                                    End If
                                    If subrec1.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", subrec1.ItemRef_FullName))
                                        sqlLine &= ",ItemRef_FullName"
                                        sqlLine1 &= ",:ItemRef_FullName"
                                    End If
                                    If subrec1.Desc <> "" Then
                                        ' Lines inside a group store Desc under Description as
                                        ' well.
                                        .Parameters.Add(New OracleParameter("Description", subrec1.Desc))
                                        sqlLine &= ",Description"
                                        sqlLine1 &= ",:Description"
                                    End If
                                    If subrec1.Quantity <> "" Then
                                        ' Quantity is parsed as a decimal. A failure ends this
                                        ' invoice's group pass at this line.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(subrec1.Quantity)))
                                        sqlLine &= ",Quantity"
                                        sqlLine1 &= ",:Quantity"
                                    End If
                                    If subrec1.UnitOfMeasure <> "" Then
                                        ' UnitOfMeasure is inserted as text.
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", subrec1.UnitOfMeasure))
                                        sqlLine &= ",UnitOfMeasure"
                                        sqlLine1 &= ",:UnitOfMeasure"
                                    End If
                                    If subrec1.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", subrec1.OverrideUOMSetRef_ListID))
                                        sqlLine &= ",OverrideUOMSetRef_ListID"
                                        sqlLine1 &= ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If subrec1.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", subrec1.OverrideUOMSetRef_FullName))
                                        sqlLine &= ",OverrideUOMSetRef_FullName"
                                        sqlLine1 &= ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If subrec1.Rate <> "" Then
                                        ' Rate and RatePercent are each optional and parsed as
                                        ' decimals under the current culture.
                                        .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(subrec1.Rate)))
                                        sqlLine &= ",Rate"
                                        sqlLine1 &= ",:Rate"
                                    End If
                                    If subrec1.RatePercent <> "" Then
                                        .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(subrec1.RatePercent)))
                                        sqlLine &= ",RatePercent"
                                        sqlLine1 &= ",:RatePercent"
                                    End If
                                    If subrec1.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", subrec1.ClassRef_ListID))
                                        sqlLine &= ",ClassRef_ListID"
                                        sqlLine1 &= ",:ClassRef_ListID"
                                    End If
                                    If subrec1.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", subrec1.ClassRef_FullName))
                                        sqlLine &= ",ClassRef_FullName"
                                        sqlLine1 &= ",:ClassRef_FullName"
                                    End If
                                    If subrec1.Amount <> "" Then
                                        ' Amount on a nested line is parsed like a top-level line
                                        ' amount.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(subrec1.Amount)))
                                        sqlLine &= ",Amount"
                                        sqlLine1 &= ",:Amount"
                                    End If
                                    If subrec1.TaxAmount <> "" Then
                                        ' TaxAmount is parsed as a decimal.
                                        .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(subrec1.TaxAmount)))
                                        sqlLine &= ",TaxAmount"
                                        sqlLine1 &= ",:TaxAmount"
                                    End If
                                    If subrec1.InvSiteRef_ListID <> "" Then
                                        ' Inventory site references follow the pairwise rule.
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", subrec1.InvSiteRef_ListID))
                                        sqlLine &= ",InvSiteRef_ListID"
                                        sqlLine1 &= ",:InvSiteRef_ListID"
                                    End If
                                    If subrec1.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", subrec1.InvSiteRef_FullName))
                                        sqlLine &= ",InvSiteRef_FullName"
                                        sqlLine1 &= ",:InvSiteRef_FullName"
                                    End If
                                    If subrec1.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", subrec1.InvSiteLocRef_ListID))
                                        sqlLine &= ",InvSiteLocRef_ListID"
                                        sqlLine1 &= ",:InvSiteLocRef_ListID"
                                    End If
                                    If subrec1.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", subrec1.InvSiteLocRef_FullName))
                                        sqlLine &= ",InvSiteLocRef_FullName"
                                        sqlLine1 &= ",:InvSiteLocRef_FullName"
                                    End If
                                    If subrec1.SerialNumber <> "" Then
                                        ' SerialNumber and LotNumber are separate text columns.
                                        .Parameters.Add(New OracleParameter("SerialNumber", subrec1.SerialNumber))
                                        sqlLine &= ",SerialNumber"
                                        sqlLine1 &= ",:SerialNumber"
                                    End If
                                    If subrec1.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", subrec1.LotNumber))
                                        sqlLine &= ",LotNumber"
                                        sqlLine1 &= ",:LotNumber"
                                    End If
                                    If subrec1.ServiceDate <> "" Then
                                        ' ServiceDate becomes midnight when the text carries no
                                        ' time.
                                        .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(subrec1.ServiceDate)))
                                        sqlLine &= ",ServiceDate"
                                        sqlLine1 &= ",:ServiceDate"
                                    End If
                                    If subrec1.SalesTaxCodeRef_ListID <> "" Then
                                        ' Sales tax code references follow the pairwise rule.
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", subrec1.SalesTaxCodeRef_ListID))
                                        sqlLine &= ",SalesTaxCodeRef_ListID"
                                        sqlLine1 &= ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If subrec1.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", subrec1.SalesTaxCodeRef_FullName))
                                        sqlLine &= ",SalesTaxCodeRef_FullName"
                                        sqlLine1 &= ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If subrec1.IsTaxable <> "" Then
                                        ' IsTaxable is inserted as the text received.
                                        .Parameters.Add(New OracleParameter("IsTaxable", subrec1.IsTaxable))
                                        sqlLine &= ",IsTaxable"
                                        sqlLine1 &= ",:IsTaxable"
                                    End If
                                    If subrec1.Other1 <> "" Then
                                        ' Other1 and Other2 are inserted unchanged.
                                        .Parameters.Add(New OracleParameter("Other1", subrec1.Other1))
                                        sqlLine &= ",Other1"
                                        sqlLine1 &= ",:Other1"
                                    End If
                                    If subrec1.Other2 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other2", subrec1.Other2))
                                        sqlLine &= ",Other2"
                                        sqlLine1 &= ",:Other2"
                                    End If
                                    If subrec1.LinkToTxn_TxnID <> "" Then
                                        ' The LinkToTxn columns are written independently, each
                                        ' only when present.
                                        .Parameters.Add(New OracleParameter("LinkToTxn_TxnID", subrec1.LinkToTxn_TxnID))
                                        sqlLine &= ",LinkToTxn_TxnID"
                                        sqlLine1 &= ",:LinkToTxn_TxnID"
                                    End If
                                    If subrec1.LinkToTxn_TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkToTxn_TxnLineID", subrec1.LinkToTxn_TxnLineID))
                                        sqlLine &= ",LinkToTxn_TxnLineID"
                                        sqlLine1 &= ",:LinkToTxn_TxnLineID"
                                    End If
                                    If subrec1.CustomField1 <> "" Then
                                        ' The nested line's custom fields bind a value or DBNull
                                        ' for each of the fifteen, in ascending order.
                                        .Parameters.Add(New OracleParameter("CustomField1", subrec1.CustomField1))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                    End If
                                    ' These appends run in both branches, so all fifteen custom
                                    ' columns appear in every nested insert.
                                    sqlLine &= ",CustomField1"
                                    sqlLine1 &= ",:CustomField1"
                                    If subrec1.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", subrec1.CustomField2))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField2"
                                    sqlLine1 &= ",:CustomField2"
                                    If subrec1.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", subrec1.CustomField3))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField3"
                                    sqlLine1 &= ",:CustomField3"
                                    If subrec1.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", subrec1.CustomField4))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField4"
                                    sqlLine1 &= ",:CustomField4"
                                    If subrec1.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", subrec1.CustomField5))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField5"
                                    sqlLine1 &= ",:CustomField5"
                                    If subrec1.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", subrec1.CustomField6))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField6"
                                    sqlLine1 &= ",:CustomField6"
                                    If subrec1.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", subrec1.CustomField7))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField7"
                                    sqlLine1 &= ",:CustomField7"
                                    If subrec1.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", subrec1.CustomField8))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField8"
                                    sqlLine1 &= ",:CustomField8"
                                    If subrec1.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", subrec1.CustomField9))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField9"
                                    sqlLine1 &= ",:CustomField9"
                                    If subrec1.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", subrec1.CustomField10))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField10"
                                    sqlLine1 &= ",:CustomField10"
                                    If subrec1.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", subrec1.CustomField11))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField11"
                                    sqlLine1 &= ",:CustomField11"
                                    If subrec1.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", subrec1.CustomField12))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField12"
                                    sqlLine1 &= ",:CustomField12"
                                    If subrec1.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", subrec1.CustomField13))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField13"
                                    sqlLine1 &= ",:CustomField13"
                                    If subrec1.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", subrec1.CustomField14))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField14"
                                    sqlLine1 &= ",:CustomField14"
                                    If subrec1.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", subrec1.CustomField15))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                    End If
                                    sqlLine &= ",CustomField15"
                                    sqlLine1 &= ",:CustomField15"

                                    If subrec1.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY follows the custom fields in both lists.
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", subrec1.PARENT_IDKEY))
                                        sqlLine &= ",PARENT_IDKEY"
                                        sqlLine1 &= ",:PARENT_IDKEY"
                                    End If
                                    ' When present, GroupPARENT_IDKEY ties this line to its group.
                                    If subrec1.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", subrec1.GroupPARENT_IDKEY))
                                        sqlLine &= ",GroupPARENT_IDKEY"
                                        sqlLine1 &= ",:GroupPARENT_IDKEY"
                                    End If
                                    ' The same -1 rule for SeqNum applies to lines inside a group.
                                    If subrec1.SeqNum <> -1 Then
                                        ' SeqNum is bound as text and placed last when present.
                                        .Parameters.Add(New OracleParameter("SeqNum", subrec1.SeqNum.ToString))
                                        sqlLine &= ",SeqNum"
                                        sqlLine1 &= ",:SeqNum"
                                    End If

                                    ' This assembles the nested line's INSERT in the same way as a
                                    ' top-level line.
                                    sql &= sqlLine & " ) VALUES ( " & sqlLine1 & " )"

                                    ' The connection is attached once this line's statement text
                                    ' is complete.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' Each nested line is its own statement. Lines written before a
                                ' failure stay under their group.
                                commandOracle.ExecuteNonQuery()
                                ' This Dispose runs only after a successful insert.
                                commandOracle.Dispose()
                            Next
                        Next

                        ' This marks the end of the group table for this invoice, after all its
                        ' groups and their lines are written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure here can land between a group insert and its line items. That
                        ' leaves the group row with some or none of its lines, and any later
                        ' groups of this invoice unwritten. The pass then moves on to the next
                        ' invoice.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & rec.TxnID & ". " & ex.Message, gMyName, False)
                        ' As in the other passes, NewError gets the message without the TxnID, and
                        ' the pass continues with the next invoice.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try

                End If
            Next
            ' end Sub tables
        End If

    End Sub

#End Region


End Class
