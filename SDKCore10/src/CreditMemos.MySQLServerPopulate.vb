Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient

Partial Public Class CreditMemos
    ''' <summary>
    ''' Writes each credit memo in the list to the creditmemo table. When gSupportSubTablesPopulate
    ''' is set, it then rewrites the linked transaction, line and line group rows of each memo in
    ''' three further passes. Every statement runs on its own against oConnMySQL, and nothing in
    ''' this method opens that connection, so it must already be open. A memo or child set that
    ''' fails is logged and passed to NewError, and the loop goes on with the next one, so one bad
    ''' value does not stop the batch. A cancel request ends the method at once, and rows written
    ''' before it stay in the database.
    ''' </summary>
    Private Sub MySQLServerPopulate(_creditMemoList As List(Of CreditMemo))
        ' Holds only the text of the existence check. The UPDATE and INSERT statements are built
        ' in SQLWhere instead, so sql is assigned at most once per memo and no Catch ever logs it.
        Dim sql As String = ""
        ' Column list of the INSERT being built. It is set back to empty before every memo INSERT
        ' and before every child row INSERT, so no column name from the previous statement can
        ' carry into the next one.
        Dim SQLInsert As String = ""
        ' Placeholder list that matches SQLInsert. Both grow inside the same If block for each
        ' field, so a statement with n listed columns always has n placeholders in the same
        ' positions, and the VALUES clause depends on that.
        Dim SQLValue As String = ""
        ' Holds the whole statement text, UPDATE or INSERT, not only a WHERE clause. Because it
        ' lives at method level, each Catch can log whatever text had been built when the
        ' exception was thrown.
        Dim SQLWhere As String = ""
        ' Declared as Object and compared with a number further down. With Option Strict Off, that
        ' comparison is resolved at run time against whatever ExecuteScalar returned, which for
        ' COUNT(*) in MySQL is a 64-bit integer.
        Dim ctr As Object = 0
        ' Sum of the linkedTxnList counts of the memos whose own row was written in the first
        ' loop. It is fixed before the linked pass starts and is the second number of every
        ' ChildRecordEvent in that pass. Example: memos with 2, 0 and 3 linked items give 5.
        Dim ctrLinkedTxn As Long = 0
        ' Counts only the lines held directly by each memo. Lines nested inside a line group are
        ' not added, because only the memo's creditMemoLineRetList is summed, so this total is
        ' used only by the top-level line pass.
        Dim ctrLines As Long = 0
        ' Counts line groups, not the lines inside them. Example: one memo with two groups of four
        ' lines each adds 2 here and 0 to ctrLines.
        Dim ctrLinesGroup As Long = 0

        ' The list is walked four times in all, once here for the memo rows and once in each child
        ' pass, always in the same order.
        For Each oCreditMemo In _creditMemoList
            ' One Try covers the whole memo: the cancel check, the lookup, the statement building,
            ' the execution and the counters. An exception from any of these steps lands in the
            ' one Catch below, so a parse error and a server error are handled the same way.
            Try
                ' Checked once before each memo, so a cancel takes effect between memos, never in
                ' the middle of one. Memos already sent are not undone.
                If gCancel = True Then
                    ' Raised before leaving so that listeners learn the run stopped early. No
                    ' RecordEvent or child event follows for this memo or any later one.
                    RaiseEvent CancelEvent()
                    ' Leaving here also skips all three child passes. Memos already written in
                    ' this loop keep whatever linked, line and group rows their tables held before
                    ' the run.
                    Exit Sub
                End If
                ' Cleared first so that, if the lookup below throws, the Catch does not log the
                ' statement text of the previous memo.
                SQLWhere = ""
                ' Sent once per memo with the same text, before the lookup, so a listener sees it
                ' even for a memo that then fails.
                RaiseEvent StatusEvent("Sending to database: CreditMemo")
                ' The existence lookup runs when user data is supported, when no append mode is
                ' set, or when the table already holds rows. When none of these holds, no SELECT
                ' is sent and the branch below depends only on ctr as it stands. On the first memo
                ' ctr is 0, so that memo is inserted.
                If gSupportUserDataField Or (gAppendData = "") Or gTableHasRecords Then
                    'Does record already exist
                    sql = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = @TxnID"
                    ' commandMySQL is a shared field that is replaced by a new command for each
                    ' statement.
                    commandMySQL = New MySqlCommand(sql, oConnMySQL)
                    ' TxnID goes in as a parameter, so its text is never spliced into the SQL
                    ' string.
                    commandMySQL.Parameters.AddWithValue("@TxnID", oCreditMemo.TxnID)
                    ' A count of 0 leads to the INSERT branch and a count of 1 or more to the
                    ' UPDATE branch. If this call throws, for example because the connection is
                    ' not open, neither branch runs and the memo goes straight to the Catch.
                    ctr = commandMySQL.ExecuteScalar()
                    ' The command is disposed as soon as its single value has been read. The count
                    ' already copied into ctr stays usable afterwards.
                    commandMySQL.Dispose()
                End If

                ' Any count above zero takes the UPDATE path. If several rows share the TxnID, the
                ' UPDATE changes all of them, because it filters on TxnID alone.
                If ctr > 0 Then
                    'If exists, then UPDATE
                    SQLWhere = "UPDATE creditmemo Set "
                    ' From here the SET list is built field by field under two rules. Dates,
                    ' numbers, flags, EditSequence, PONumber, CustSalesTaxCodeRef, ExternalGUID
                    ' and UserData are added only when the incoming value is not empty, so an
                    ' empty value leaves the stored column as it was. Reference pairs, addresses,
                    ' RefNumber, FOB, Memo, Other and the custom fields are always added and are
                    ' sent as NULL when empty, so clearing one of them at the source clears it
                    ' here too. For example, a memo with an empty Memo and an empty DueDate gets
                    ' Memo set to NULL while its stored DueDate keeps its old value.
                    commandMySQL = New MySqlCommand
                    ' Inside this block, the leading-dot members and the explicit commandMySQL
                    ' name refer to the same new command object. Both styles used below therefore
                    ' add to one parameter collection.
                    With commandMySQL
                        ' Parameters are matched to the SQL by name, so the order in which they
                        ' are added does not need to follow the order of the SET list.
                        .Parameters.Clear()
                        ' When TimeCreated is empty, the first fragment added below begins with a
                        ' comma, and the Replace after the last field removes it. Example: with
                        ' TimeCreated empty and TimeModified set, the text reads "UPDATE
                        ' creditmemo Set ,TimeModified=@TimeModified" until that Replace runs.
                        If oCreditMemo.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture of the thread. A
                            ' string it cannot read throws before the statement is sent, so the
                            ' Catch skips this whole memo and no partial UPDATE reaches the
                            ' server.
                            commandMySQL.Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(oCreditMemo.TimeCreated))
                            ' Every later fragment starts with a comma, so this is the one entry
                            ' of the SET list written without one.
                            SQLWhere &= "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified is written only when a value came in, so an empty one keeps
                        ' the stored timestamp. A date-only string converts to midnight of that
                        ' day, since Convert.ToDateTime adds no time of its own.
                        If oCreditMemo.TimeModified <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(oCreditMemo.TimeModified))
                            SQLWhere &= ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text without parsing. Any non-empty string,
                        ' numeric or not, is accepted, and this field cannot throw during the
                        ' build.
                        If oCreditMemo.EditSequence <> "" Then
                            commandMySQL.Parameters.AddWithValue("@EditSequence", oCreditMemo.EditSequence)
                            SQLWhere &= ",EditSequence=@EditSequence"
                        End If
                        ' A TxnNumber that is Nothing also counts as empty here, because Visual
                        ' Basic string comparison treats Nothing as equal to "". It is then left
                        ' out of the SET list instead of being parsed. The same holds for every <>
                        ' "" check in this method.
                        If oCreditMemo.TxnNumber <> "" Then
                            ' Integer.Parse accepts only a whole number within the 32-bit range.
                            ' "2147483648" throws an OverflowException and "12.0" a
                            ' FormatException, and either one skips the memo through the Catch.
                            commandMySQL.Parameters.AddWithValue("@TxnNumber", Integer.Parse(oCreditMemo.TxnNumber))
                            ' Integer.Parse allows leading and trailing spaces and a sign, so " 42
                            ' " is bound as 42. A group separator, as in "1,000", throws instead.
                            SQLWhere &= ",TxnNumber=@TxnNumber"
                        End If
                        ' An empty reference ID is sent as DBNull, so the column becomes NULL
                        ' rather than an empty string.
                        If oCreditMemo.CustomerRef_ListID <> "" Then
                            ' A non-empty value is bound exactly as received, with no trimming. A
                            ' value made only of spaces is therefore not treated as empty and is
                            ' sent as spaces.
                            commandMySQL.Parameters.AddWithValue("@CustomerRef_ListID", oCreditMemo.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the provider sends as SQL NULL
                            ' rather than as an empty string.
                            commandMySQL.Parameters.AddWithValue("@CustomerRef_ListID", System.Convert.DBNull)
                        End If
                        ' Appended whichever branch above ran, so this column is in every UPDATE.
                        SQLWhere &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        ' Each half of a reference pair is tested on its own. A memo can carry a
                        ' ListID with an empty FullName, and the UPDATE then stores the new ListID
                        ' next to a NULL FullName.
                        If oCreditMemo.CustomerRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerRef_FullName", oCreditMemo.CustomerRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomerRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' Example: if a row has a stored ClassRef pair and the incoming memo has
                        ' both halves empty, this UPDATE leaves NULL in both ClassRef columns.
                        If oCreditMemo.ClassRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ClassRef_ListID", oCreditMemo.ClassRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ClassRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ClassRef_ListID=@ClassRef_ListID"
                        ' ClassRef_FullName follows the same NULL-when-empty rule as its ListID,
                        ' whatever the ListID held.
                        If oCreditMemo.ClassRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ClassRef_FullName", oCreditMemo.ClassRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ClassRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ClassRef_FullName=@ClassRef_FullName"
                        ' ARAccountRef_ListID is cleared to NULL when empty, like the other
                        ' reference pairs in this statement.
                        If oCreditMemo.ARAccountRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ARAccountRef_ListID", oCreditMemo.ARAccountRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ARAccountRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        ' ARAccountRef_FullName also goes as NULL when empty, whether or not its
                        ' ListID was set.
                        If oCreditMemo.ARAccountRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ARAccountRef_FullName", oCreditMemo.ARAccountRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ARAccountRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        ' TemplateRef follows the always-written rule, so an update that carries
                        ' no template clears the stored one.
                        If oCreditMemo.TemplateRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TemplateRef_ListID", oCreditMemo.TemplateRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@TemplateRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        ' The template's FullName is handled the same way as its ListID and is
                        ' NULL when empty.
                        If oCreditMemo.TemplateRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TemplateRef_FullName", oCreditMemo.TemplateRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@TemplateRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' The parameter is bound as a DateTime, so the server receives a date
                        ' value and not the original string. A string with only a time part gets
                        ' the current date from Convert.ToDateTime.
                        If oCreditMemo.TxnDate <> "" Then
                            ' TxnDate is overwritten only when a date came in, so an empty TxnDate
                            ' keeps the stored date.
                            commandMySQL.Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(oCreditMemo.TxnDate))
                            SQLWhere &= ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is bound as text and never parsed, so leading zeros such as
                        ' "00123" stay in the value sent.
                        If oCreditMemo.RefNumber <> "" Then
                            commandMySQL.Parameters.AddWithValue("@RefNumber", oCreditMemo.RefNumber)
                        Else
                            commandMySQL.Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        ' RefNumber is always in the SET list, so an update with an empty
                        ' RefNumber replaces the stored one with NULL.
                        SQLWhere &= ",RefNumber=@RefNumber"
                        ' Each of the ten billing address fields is written on its own and is NULL
                        ' when empty. Example: a stored address with Addr3 filled, updated from a
                        ' memo whose address has only Addr1 and Addr2, ends with NULL in Addr3.
                        If oCreditMemo.BillAddress_Addr1 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr1", oCreditMemo.BillAddress_Addr1)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr1", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        ' Addr2 does not depend on Addr1. An address with Addr1 empty and Addr2
                        ' filled is stored that way, without shifting lines up.
                        If oCreditMemo.BillAddress_Addr2 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr2", oCreditMemo.BillAddress_Addr2)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr2", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        If oCreditMemo.BillAddress_Addr3 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr3", oCreditMemo.BillAddress_Addr3)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr3", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        ' Addr4 follows the same rule, NULL when empty, even when the lines before
                        ' it are filled.
                        If oCreditMemo.BillAddress_Addr4 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr4", oCreditMemo.BillAddress_Addr4)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr4", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        If oCreditMemo.BillAddress_Addr5 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr5", oCreditMemo.BillAddress_Addr5)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr5", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        ' City, State, PostalCode and Country are not checked against each other.
                        ' Any combination received, including a partly empty one, is stored as it
                        ' is, with NULL for the empty parts.
                        If oCreditMemo.BillAddress_City <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_City", oCreditMemo.BillAddress_City)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_City", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_City=@BillAddress_City"
                        If oCreditMemo.BillAddress_State <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_State", oCreditMemo.BillAddress_State)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_State", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_State=@BillAddress_State"
                        ' The postal code is bound as text, so a code such as "01234" keeps its
                        ' leading zero in the value sent.
                        If oCreditMemo.BillAddress_PostalCode <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_PostalCode", oCreditMemo.BillAddress_PostalCode)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_PostalCode", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If oCreditMemo.BillAddress_Country <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Country", oCreditMemo.BillAddress_Country)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Country", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Country=@BillAddress_Country"
                        ' BillAddress_Note follows the same rule and is the last billing entry in
                        ' the SET list.
                        If oCreditMemo.BillAddress_Note <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Note", oCreditMemo.BillAddress_Note)
                        Else
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Note", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",BillAddress_Note=@BillAddress_Note"
                        ' The shipping fields repeat the billing rules and are not copied from the
                        ' billing address. An empty shipping address therefore turns all ten
                        ' ShipAddress columns to NULL, even when the billing address is filled.
                        If oCreditMemo.ShipAddress_Addr1 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr1", oCreditMemo.ShipAddress_Addr1)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr1", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If oCreditMemo.ShipAddress_Addr2 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr2", oCreditMemo.ShipAddress_Addr2)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr2", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If oCreditMemo.ShipAddress_Addr3 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr3", oCreditMemo.ShipAddress_Addr3)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr3", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If oCreditMemo.ShipAddress_Addr4 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr4", oCreditMemo.ShipAddress_Addr4)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr4", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If oCreditMemo.ShipAddress_Addr5 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr5", oCreditMemo.ShipAddress_Addr5)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr5", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        ' ShipAddress_City is set on its own, NULL when empty, like its billing
                        ' counterpart.
                        If oCreditMemo.ShipAddress_City <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_City", oCreditMemo.ShipAddress_City)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_City", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_City=@ShipAddress_City"
                        If oCreditMemo.ShipAddress_State <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_State", oCreditMemo.ShipAddress_State)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_State", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_State=@ShipAddress_State"
                        ' As with billing, the shipping postal code is sent as text with any
                        ' leading zeros kept.
                        If oCreditMemo.ShipAddress_PostalCode <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_PostalCode", oCreditMemo.ShipAddress_PostalCode)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_PostalCode", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If oCreditMemo.ShipAddress_Country <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Country", oCreditMemo.ShipAddress_Country)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Country", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Country=@ShipAddress_Country"
                        ' ShipAddress_Note ends the address block. The flags, references and
                        ' amounts that follow use their own rules.
                        If oCreditMemo.ShipAddress_Note <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Note", oCreditMemo.ShipAddress_Note)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Note", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipAddress_Note=@ShipAddress_Note"
                        ' A flag is written only when it came in. An update can switch IsPending
                        ' between true and false, but it cannot reset the column to NULL.
                        If oCreditMemo.IsPending <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case and with surrounding spaces. "1", "0" or "yes" throw a
                            ' FormatException, and the memo is skipped.
                            commandMySQL.Parameters.AddWithValue("@IsPending", System.Convert.ToBoolean(oCreditMemo.IsPending))
                            SQLWhere &= ",IsPending=@IsPending"
                        End If
                        ' This check and the NULL rule of the TermsRef pair below are independent.
                        ' One UPDATE can keep the stored PONumber while clearing the stored
                        ' TermsRef pair.
                        If oCreditMemo.PONumber <> "" Then
                            ' Unlike most text fields in this UPDATE, PONumber is written only
                            ' when not empty, so an empty PONumber leaves the stored one in place.
                            commandMySQL.Parameters.AddWithValue("@PONumber", oCreditMemo.PONumber)
                            SQLWhere &= ",PONumber=@PONumber"
                        End If
                        ' TermsRef_ListID follows the always-written rule and is NULL when empty.
                        If oCreditMemo.TermsRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TermsRef_ListID", oCreditMemo.TermsRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@TermsRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",TermsRef_ListID=@TermsRef_ListID"
                        ' TermsRef_FullName is also NULL when empty, independent of the ListID.
                        If oCreditMemo.TermsRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TermsRef_FullName", oCreditMemo.TermsRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@TermsRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",TermsRef_FullName=@TermsRef_FullName"
                        ' An empty DueDate keeps the stored one, and a present one replaces it. An
                        ' update can move a due date but never clear it.
                        If oCreditMemo.DueDate <> "" Then
                            commandMySQL.Parameters.AddWithValue("@DueDate", System.Convert.ToDateTime(oCreditMemo.DueDate))
                            SQLWhere &= ",DueDate=@DueDate"
                        End If
                        ' SalesRepRef_ListID is always in the SET list and is NULL when empty.
                        If oCreditMemo.SalesRepRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesRepRef_ListID", oCreditMemo.SalesRepRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@SalesRepRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        ' The sales rep's FullName is handled on its own, so a NULL name can sit
                        ' next to a stored ListID.
                        If oCreditMemo.SalesRepRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesRepRef_FullName", oCreditMemo.SalesRepRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@SalesRepRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        ' FOB is free text and is always written, so clearing it at the source
                        ' clears the column here.
                        If oCreditMemo.FOB <> "" Then
                            commandMySQL.Parameters.AddWithValue("@FOB", oCreditMemo.FOB)
                        Else
                            commandMySQL.Parameters.AddWithValue("@FOB", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",FOB=@FOB"
                        ' ShipDate behaves like DueDate: it is kept when empty, replaced when
                        ' present, and never cleared.
                        If oCreditMemo.ShipDate <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipDate", System.Convert.ToDateTime(oCreditMemo.ShipDate))
                            SQLWhere &= ",ShipDate=@ShipDate"
                        End If
                        ' The ShipMethodRef pair is always written, with NULL for either empty
                        ' half.
                        If oCreditMemo.ShipMethodRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipMethodRef_ListID", oCreditMemo.ShipMethodRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipMethodRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If oCreditMemo.ShipMethodRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipMethodRef_FullName", oCreditMemo.ShipMethodRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ShipMethodRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' Every amount below is written only when present, so an empty amount
                        ' keeps the stored number. A received "0" is not empty, so it is bound as
                        ' 0 and replaces the stored value.
                        If oCreditMemo.Subtotal <> "" Then
                            ' Convert.ToDecimal reads the text with the current culture. Under a
                            ' culture where "." is the group separator and "," the decimal
                            ' separator, "12.50" is read as 1250, not 12.5, and is stored that way
                            ' without any error.
                            commandMySQL.Parameters.AddWithValue("@Subtotal", System.Convert.ToDecimal(oCreditMemo.Subtotal))
                            SQLWhere &= ",Subtotal=@Subtotal"
                        End If
                        ' ItemSalesTaxRef is always written, with NULL when empty, unlike the tax
                        ' percentage and total that follow.
                        If oCreditMemo.ItemSalesTaxRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oCreditMemo.ItemSalesTaxRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ItemSalesTaxRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If oCreditMemo.ItemSalesTaxRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oCreditMemo.ItemSalesTaxRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@ItemSalesTaxRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        ' The percentage is not checked against SalesTaxTotal or Subtotal. Each of
                        ' the three is stored on its own as received.
                        If oCreditMemo.SalesTaxPercentage <> "" Then
                            ' Stored as the number given, so "8.25" becomes 8.25, not 0.0825.
                            commandMySQL.Parameters.AddWithValue("@SalesTaxPercentage", System.Convert.ToDecimal(oCreditMemo.SalesTaxPercentage))
                            SQLWhere &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        ' Convert.ToDecimal accepts group separators. Under a culture with "," for
                        ' grouping and "." for decimals, "1,234.50" is bound as 1234.50.
                        If oCreditMemo.SalesTaxTotal <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesTaxTotal", System.Convert.ToDecimal(oCreditMemo.SalesTaxTotal))
                            SQLWhere &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' Example: Subtotal "100", SalesTaxTotal "8.25" and TotalAmount "108.25"
                        ' are each bound on their own. Nothing here checks that the total equals
                        ' the sum.
                        If oCreditMemo.TotalAmount <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TotalAmount", System.Convert.ToDecimal(oCreditMemo.TotalAmount))
                            SQLWhere &= ",TotalAmount=@TotalAmount"
                        End If
                        ' A currency symbol, as in "$5.00", makes Convert.ToDecimal throw a
                        ' FormatException, and the whole memo is then skipped before any UPDATE is
                        ' sent.
                        If oCreditMemo.CreditRemaining <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CreditRemaining", System.Convert.ToDecimal(oCreditMemo.CreditRemaining))
                            SQLWhere &= ",CreditRemaining=@CreditRemaining"
                        End If
                        ' The CurrencyRef pair is always written, with NULL for an empty half.
                        If oCreditMemo.CurrencyRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CurrencyRef_ListID", oCreditMemo.CurrencyRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CurrencyRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If oCreditMemo.CurrencyRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CurrencyRef_FullName", oCreditMemo.CurrencyRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CurrencyRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' Like the other numbers, an empty ExchangeRate keeps the stored rate in
                        ' place.
                        If oCreditMemo.ExchangeRate <> "" Then
                            ' Stored as received. Nothing here converts amounts with it, so
                            ' CreditRemainingInHomeCurrency is written exactly as it came in.
                            commandMySQL.Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(oCreditMemo.ExchangeRate))
                            SQLWhere &= ",ExchangeRate=@ExchangeRate"
                        End If
                        ' Exponent notation such as "1E3" throws, because Convert.ToDecimal does
                        ' not accept an exponent by default, and that skips the memo.
                        If oCreditMemo.CreditRemainingInHomeCurrency <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CreditRemainingInHomeCurrency", System.Convert.ToDecimal(oCreditMemo.CreditRemainingInHomeCurrency))
                            SQLWhere &= ",CreditRemainingInHomeCurrency=@CreditRemainingInHomeCurrency"
                        End If
                        ' Memo is bound as one text parameter, so quotes or line breaks inside it
                        ' need no escaping in the statement text.
                        If oCreditMemo.Memo <> "" Then
                            commandMySQL.Parameters.AddWithValue("@Memo", oCreditMemo.Memo)
                        Else
                            commandMySQL.Parameters.AddWithValue("@Memo", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",Memo=@Memo"
                        ' CustomerMsgRef_ListID follows the always-written rule, NULL when empty.
                        If oCreditMemo.CustomerMsgRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerMsgRef_ListID", oCreditMemo.CustomerMsgRef_ListID)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomerMsgRef_ListID", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        ' The message's FullName is handled independently of its ListID.
                        If oCreditMemo.CustomerMsgRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerMsgRef_FullName", oCreditMemo.CustomerMsgRef_FullName)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomerMsgRef_FullName", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        ' "TRUE" and " false " are accepted, while "Y" throws and skips the whole
                        ' memo, as for IsPending.
                        If oCreditMemo.IsToBePrinted <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsToBePrinted", System.Convert.ToBoolean(oCreditMemo.IsToBePrinted))
                            SQLWhere &= ",IsToBePrinted=@IsToBePrinted"
                        End If
                        ' IsToBeEmailed is set independently of IsToBePrinted. Both can be true at
                        ' once, and either can be left out when empty.
                        If oCreditMemo.IsToBeEmailed <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsToBeEmailed", System.Convert.ToBoolean(oCreditMemo.IsToBeEmailed))
                            SQLWhere &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        ' Only the flag is stored. The amounts above are not adjusted here for tax
                        ' being included.
                        If oCreditMemo.IsTaxIncluded <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsTaxIncluded", System.Convert.ToBoolean(oCreditMemo.IsTaxIncluded))
                            SQLWhere &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' Example: a new ListID with an empty FullName updates only the ListID, so
                        ' the stored FullName stays as it was beside the new code.
                        If oCreditMemo.CustSalesTaxCodeRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oCreditMemo.CustSalesTaxCodeRef_ListID)
                            ' Unlike the other reference pairs, these two are written only when
                            ' present, so an empty value keeps the stored code.
                            SQLWhere &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If oCreditMemo.CustSalesTaxCodeRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oCreditMemo.CustSalesTaxCodeRef_FullName)
                            SQLWhere &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is free text, always written, and NULL when empty.
                        If oCreditMemo.Other <> "" Then
                            commandMySQL.Parameters.AddWithValue("@Other", oCreditMemo.Other)
                        Else
                            commandMySQL.Parameters.AddWithValue("@Other", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",Other=@Other"
                        ' ExternalGUID is bound as text and its format is not checked, so any
                        ' non-empty string is stored.
                        If oCreditMemo.ExternalGUID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ExternalGUID", oCreditMemo.ExternalGUID)
                            ' Written only when present, so an empty ExternalGUID never clears a
                            ' stored one.
                            SQLWhere &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If oCreditMemo.CustomField1 <> "" Then
                            ' The fifteen custom fields are always in the SET list, NULL when
                            ' empty, so every update rewrites all of them.
                            commandMySQL.Parameters.AddWithValue("@CustomField1", oCreditMemo.CustomField1)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField1=@CustomField1"
                        If oCreditMemo.CustomField2 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField2", oCreditMemo.CustomField2)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField2=@CustomField2"
                        If oCreditMemo.CustomField3 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField3", oCreditMemo.CustomField3)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField3=@CustomField3"
                        If oCreditMemo.CustomField4 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField4", oCreditMemo.CustomField4)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField4=@CustomField4"
                        If oCreditMemo.CustomField5 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField5", oCreditMemo.CustomField5)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField5=@CustomField5"
                        If oCreditMemo.CustomField6 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField6", oCreditMemo.CustomField6)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField6=@CustomField6"
                        If oCreditMemo.CustomField7 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField7", oCreditMemo.CustomField7)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField7=@CustomField7"
                        If oCreditMemo.CustomField8 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField8", oCreditMemo.CustomField8)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField8=@CustomField8"
                        If oCreditMemo.CustomField9 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField9", oCreditMemo.CustomField9)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField9=@CustomField9"
                        If oCreditMemo.CustomField10 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField10", oCreditMemo.CustomField10)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField10=@CustomField10"
                        If oCreditMemo.CustomField11 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField11", oCreditMemo.CustomField11)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField11=@CustomField11"
                        If oCreditMemo.CustomField12 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField12", oCreditMemo.CustomField12)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField12=@CustomField12"
                        If oCreditMemo.CustomField13 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField13", oCreditMemo.CustomField13)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField13=@CustomField13"
                        If oCreditMemo.CustomField14 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField14", oCreditMemo.CustomField14)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField14=@CustomField14"
                        If oCreditMemo.CustomField15 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField15", oCreditMemo.CustomField15)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        SQLWhere &= ",CustomField15=@CustomField15"
                        ' UserData is written here whatever gSupportUserDataField holds. That flag
                        ' only decides whether the existence lookup runs.
                        If oCreditMemo.UserData <> "" Then
                            commandMySQL.Parameters.AddWithValue("@UserData", oCreditMemo.UserData)
                            ' Written only when not empty, so an update never clears stored user
                            ' data.
                            SQLWhere &= ",UserData=@UserData"
                        End If
                        ' Without TimeCreated the SET list would start with a comma.
                        SQLWhere = SQLWhere.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")
                        ' The TxnID bound here is the same value the lookup counted with, so the
                        ' UPDATE reaches the rows behind that count.
                        If oCreditMemo.TxnID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TxnID", oCreditMemo.TxnID)
                            ' The WHERE clause has to be the last fragment, after every SET entry,
                            ' because the text is sent exactly as built.
                            SQLWhere &= " WHERE TxnID=@TxnID"
                        End If
                        ' Connection and text are set after the parameters. Values are bound when
                        ' the command runs, so this order does not matter.
                        .Connection = oConnMySQL
                        ' CommandType.Text makes the provider run CommandText as a SQL statement,
                        ' not as the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' By now the Replace has run and the WHERE clause is in place. This is the
                        ' final text, and it is also what the Catch logs if execution fails.
                        .CommandText = SQLWhere
                    End With
                    ' The affected row count is not read. gRowsUpdated grows by one for each
                    ' UPDATE sent, even when the stored values were already the same.
                    commandMySQL.ExecuteNonQuery()
                    ' If ExecuteNonQuery throws, this Dispose and the increment below are both
                    ' skipped, and the Catch disposes the command instead.
                    commandMySQL.Dispose()

                    ' gRowsAdded and gRowsUpdated live in GlobalVariable and are not reset in this
                    ' method.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'If record Not exist, then INSERT
                    SQLInsert = ""
                    ' Both lists start empty, so the first column added, normally TxnID, can be
                    ' written without a leading comma.
                    SQLValue = ""
                    ' A column is listed in the INSERT only when it has a value, and an omitted
                    ' column takes the table's default. SQLInsert and SQLValue grow together,
                    ' column name and placeholder in the same step, so the nth column always lines
                    ' up with the nth placeholder.
                    SQLWhere = "INSERT INTO creditmemo ( "

                    ' A fresh command for the INSERT means no parameter from the lookup command is
                    ' carried into this statement.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' On a command that was just created the collection is already empty, so
                        ' this call removes nothing.
                        .Parameters.Clear()
                        ' TxnID is the key the lookup searched for. When present, it is the first
                        ' column of the new row.
                        If oCreditMemo.TxnID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TxnID", oCreditMemo.TxnID)
                            ' TxnID opens both lists and is the only entry written without a
                            ' leading comma.
                            SQLInsert &= "TxnID"
                            SQLValue &= "@TxnID"
                        End If
                        ' From here on, each field adds a comma-led column name and placeholder in
                        ' the same block, which keeps the two lists aligned.
                        If oCreditMemo.TimeCreated <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(oCreditMemo.TimeCreated))
                            SQLInsert &= ",TimeCreated"
                            SQLValue &= ",@TimeCreated"
                        End If
                        ' An empty TimeModified leaves the column out of the statement, so the row
                        ' gets the table default rather than an explicit NULL.
                        If oCreditMemo.TimeModified <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(oCreditMemo.TimeModified))
                            SQLInsert &= ",TimeModified"
                            SQLValue &= ",@TimeModified"
                        End If
                        ' EditSequence is bound as text, so it cannot throw during the build of
                        ' the INSERT.
                        If oCreditMemo.EditSequence <> "" Then
                            commandMySQL.Parameters.AddWithValue("@EditSequence", oCreditMemo.EditSequence)
                            SQLInsert &= ",EditSequence"
                            SQLValue &= ",@EditSequence"
                        End If
                        ' TxnNumber follows the same parsing rules as in the UPDATE. "12.0"
                        ' throws, and the memo is skipped before any INSERT is sent.
                        If oCreditMemo.TxnNumber <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TxnNumber", Integer.Parse(oCreditMemo.TxnNumber))
                            SQLInsert &= ",TxnNumber"
                            SQLValue &= ",@TxnNumber"
                        End If
                        ' In the INSERT, reference fields are left out when empty, while the
                        ' UPDATE above sends NULL for them. A new row therefore gets the column
                        ' default, and an existing row gets NULL.
                        If oCreditMemo.CustomerRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerRef_ListID", oCreditMemo.CustomerRef_ListID)
                            SQLInsert &= ",CustomerRef_ListID"
                            SQLValue &= ",@CustomerRef_ListID"
                        End If
                        ' Example: a memo with CustomerRef_ListID set and CustomerRef_FullName
                        ' empty lists only the ListID column. The new row's FullName column then
                        ' takes the table default.
                        If oCreditMemo.CustomerRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerRef_FullName", oCreditMemo.CustomerRef_FullName)
                            SQLInsert &= ",CustomerRef_FullName"
                            SQLValue &= ",@CustomerRef_FullName"
                        End If
                        If oCreditMemo.ClassRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ClassRef_ListID", oCreditMemo.ClassRef_ListID)
                            SQLInsert &= ",ClassRef_ListID"
                            SQLValue &= ",@ClassRef_ListID"
                        End If
                        If oCreditMemo.ClassRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ClassRef_FullName", oCreditMemo.ClassRef_FullName)
                            SQLInsert &= ",ClassRef_FullName"
                            SQLValue &= ",@ClassRef_FullName"
                        End If
                        ' The ARAccountRef columns are listed only when present, each half on its
                        ' own.
                        If oCreditMemo.ARAccountRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ARAccountRef_ListID", oCreditMemo.ARAccountRef_ListID)
                            SQLInsert &= ",ARAccountRef_ListID"
                            SQLValue &= ",@ARAccountRef_ListID"
                        End If
                        If oCreditMemo.ARAccountRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ARAccountRef_FullName", oCreditMemo.ARAccountRef_FullName)
                            SQLInsert &= ",ARAccountRef_FullName"
                            SQLValue &= ",@ARAccountRef_FullName"
                        End If
                        ' The TemplateRef columns are listed only when present, whereas the UPDATE
                        ' always writes them.
                        If oCreditMemo.TemplateRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TemplateRef_ListID", oCreditMemo.TemplateRef_ListID)
                            SQLInsert &= ",TemplateRef_ListID"
                            SQLValue &= ",@TemplateRef_ListID"
                        End If
                        If oCreditMemo.TemplateRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TemplateRef_FullName", oCreditMemo.TemplateRef_FullName)
                            SQLInsert &= ",TemplateRef_FullName"
                            SQLValue &= ",@TemplateRef_FullName"
                        End If
                        ' An empty TxnDate leaves the column to its default, and a present one is
                        ' bound as a DateTime.
                        If oCreditMemo.TxnDate <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(oCreditMemo.TxnDate))
                            SQLInsert &= ",TxnDate"
                            SQLValue &= ",@TxnDate"
                        End If
                        ' RefNumber is left out when empty, whereas the UPDATE would write NULL
                        ' for it.
                        If oCreditMemo.RefNumber <> "" Then
                            commandMySQL.Parameters.AddWithValue("@RefNumber", oCreditMemo.RefNumber)
                            SQLInsert &= ",RefNumber"
                            SQLValue &= ",@RefNumber"
                        End If
                        ' Each billing line is listed only when it has text. A three-line address
                        ' adds Addr1 to Addr3 and leaves Addr4 and Addr5 to the column default.
                        If oCreditMemo.BillAddress_Addr1 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr1", oCreditMemo.BillAddress_Addr1)
                            SQLInsert &= ",BillAddress_Addr1"
                            SQLValue &= ",@BillAddress_Addr1"
                        End If
                        If oCreditMemo.BillAddress_Addr2 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr2", oCreditMemo.BillAddress_Addr2)
                            SQLInsert &= ",BillAddress_Addr2"
                            SQLValue &= ",@BillAddress_Addr2"
                        End If
                        If oCreditMemo.BillAddress_Addr3 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr3", oCreditMemo.BillAddress_Addr3)
                            SQLInsert &= ",BillAddress_Addr3"
                            SQLValue &= ",@BillAddress_Addr3"
                        End If
                        If oCreditMemo.BillAddress_Addr4 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr4", oCreditMemo.BillAddress_Addr4)
                            SQLInsert &= ",BillAddress_Addr4"
                            SQLValue &= ",@BillAddress_Addr4"
                        End If
                        If oCreditMemo.BillAddress_Addr5 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Addr5", oCreditMemo.BillAddress_Addr5)
                            SQLInsert &= ",BillAddress_Addr5"
                            SQLValue &= ",@BillAddress_Addr5"
                        End If
                        If oCreditMemo.BillAddress_City <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_City", oCreditMemo.BillAddress_City)
                            SQLInsert &= ",BillAddress_City"
                            SQLValue &= ",@BillAddress_City"
                        End If
                        If oCreditMemo.BillAddress_State <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_State", oCreditMemo.BillAddress_State)
                            SQLInsert &= ",BillAddress_State"
                            SQLValue &= ",@BillAddress_State"
                        End If
                        If oCreditMemo.BillAddress_PostalCode <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_PostalCode", oCreditMemo.BillAddress_PostalCode)
                            SQLInsert &= ",BillAddress_PostalCode"
                            SQLValue &= ",@BillAddress_PostalCode"
                        End If
                        If oCreditMemo.BillAddress_Country <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Country", oCreditMemo.BillAddress_Country)
                            SQLInsert &= ",BillAddress_Country"
                            SQLValue &= ",@BillAddress_Country"
                        End If
                        If oCreditMemo.BillAddress_Note <> "" Then
                            commandMySQL.Parameters.AddWithValue("@BillAddress_Note", oCreditMemo.BillAddress_Note)
                            SQLInsert &= ",BillAddress_Note"
                            SQLValue &= ",@BillAddress_Note"
                        End If
                        ' The shipping fields are independent of the billing ones here as well. An
                        ' empty shipping address adds no ShipAddress columns at all.
                        If oCreditMemo.ShipAddress_Addr1 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr1", oCreditMemo.ShipAddress_Addr1)
                            SQLInsert &= ",ShipAddress_Addr1"
                            SQLValue &= ",@ShipAddress_Addr1"
                        End If
                        If oCreditMemo.ShipAddress_Addr2 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr2", oCreditMemo.ShipAddress_Addr2)
                            SQLInsert &= ",ShipAddress_Addr2"
                            SQLValue &= ",@ShipAddress_Addr2"
                        End If
                        If oCreditMemo.ShipAddress_Addr3 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr3", oCreditMemo.ShipAddress_Addr3)
                            SQLInsert &= ",ShipAddress_Addr3"
                            SQLValue &= ",@ShipAddress_Addr3"
                        End If
                        If oCreditMemo.ShipAddress_Addr4 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr4", oCreditMemo.ShipAddress_Addr4)
                            SQLInsert &= ",ShipAddress_Addr4"
                            SQLValue &= ",@ShipAddress_Addr4"
                        End If
                        If oCreditMemo.ShipAddress_Addr5 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Addr5", oCreditMemo.ShipAddress_Addr5)
                            SQLInsert &= ",ShipAddress_Addr5"
                            SQLValue &= ",@ShipAddress_Addr5"
                        End If
                        If oCreditMemo.ShipAddress_City <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_City", oCreditMemo.ShipAddress_City)
                            SQLInsert &= ",ShipAddress_City"
                            SQLValue &= ",@ShipAddress_City"
                        End If
                        If oCreditMemo.ShipAddress_State <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_State", oCreditMemo.ShipAddress_State)
                            SQLInsert &= ",ShipAddress_State"
                            SQLValue &= ",@ShipAddress_State"
                        End If
                        If oCreditMemo.ShipAddress_PostalCode <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_PostalCode", oCreditMemo.ShipAddress_PostalCode)
                            SQLInsert &= ",ShipAddress_PostalCode"
                            SQLValue &= ",@ShipAddress_PostalCode"
                        End If
                        If oCreditMemo.ShipAddress_Country <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Country", oCreditMemo.ShipAddress_Country)
                            SQLInsert &= ",ShipAddress_Country"
                            SQLValue &= ",@ShipAddress_Country"
                        End If
                        If oCreditMemo.ShipAddress_Note <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipAddress_Note", oCreditMemo.ShipAddress_Note)
                            SQLInsert &= ",ShipAddress_Note"
                            SQLValue &= ",@ShipAddress_Note"
                        End If
                        ' The same ToBoolean rules apply. When empty, IsPending is left out and
                        ' takes its default.
                        If oCreditMemo.IsPending <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsPending", System.Convert.ToBoolean(oCreditMemo.IsPending))
                            SQLInsert &= ",IsPending"
                            SQLValue &= ",@IsPending"
                        End If
                        ' PONumber is listed only when present, just as the UPDATE writes it only
                        ' when present.
                        If oCreditMemo.PONumber <> "" Then
                            commandMySQL.Parameters.AddWithValue("@PONumber", oCreditMemo.PONumber)
                            SQLInsert &= ",PONumber"
                            SQLValue &= ",@PONumber"
                        End If
                        If oCreditMemo.TermsRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TermsRef_ListID", oCreditMemo.TermsRef_ListID)
                            SQLInsert &= ",TermsRef_ListID"
                            SQLValue &= ",@TermsRef_ListID"
                        End If
                        If oCreditMemo.TermsRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TermsRef_FullName", oCreditMemo.TermsRef_FullName)
                            SQLInsert &= ",TermsRef_FullName"
                            SQLValue &= ",@TermsRef_FullName"
                        End If
                        ' An empty DueDate leaves the column to its default.
                        If oCreditMemo.DueDate <> "" Then
                            commandMySQL.Parameters.AddWithValue("@DueDate", System.Convert.ToDateTime(oCreditMemo.DueDate))
                            SQLInsert &= ",DueDate"
                            SQLValue &= ",@DueDate"
                        End If
                        If oCreditMemo.SalesRepRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesRepRef_ListID", oCreditMemo.SalesRepRef_ListID)
                            SQLInsert &= ",SalesRepRef_ListID"
                            SQLValue &= ",@SalesRepRef_ListID"
                        End If
                        If oCreditMemo.SalesRepRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesRepRef_FullName", oCreditMemo.SalesRepRef_FullName)
                            SQLInsert &= ",SalesRepRef_FullName"
                            SQLValue &= ",@SalesRepRef_FullName"
                        End If
                        If oCreditMemo.FOB <> "" Then
                            commandMySQL.Parameters.AddWithValue("@FOB", oCreditMemo.FOB)
                            SQLInsert &= ",FOB"
                            SQLValue &= ",@FOB"
                        End If
                        ' ShipDate follows the same present-only rule as DueDate.
                        If oCreditMemo.ShipDate <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipDate", System.Convert.ToDateTime(oCreditMemo.ShipDate))
                            SQLInsert &= ",ShipDate"
                            SQLValue &= ",@ShipDate"
                        End If
                        If oCreditMemo.ShipMethodRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipMethodRef_ListID", oCreditMemo.ShipMethodRef_ListID)
                            SQLInsert &= ",ShipMethodRef_ListID"
                            SQLValue &= ",@ShipMethodRef_ListID"
                        End If
                        If oCreditMemo.ShipMethodRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ShipMethodRef_FullName", oCreditMemo.ShipMethodRef_FullName)
                            SQLInsert &= ",ShipMethodRef_FullName"
                            SQLValue &= ",@ShipMethodRef_FullName"
                        End If
                        ' Subtotal is read with the current culture, as in the UPDATE. An
                        ' unreadable value skips the memo before anything is sent.
                        If oCreditMemo.Subtotal <> "" Then
                            commandMySQL.Parameters.AddWithValue("@Subtotal", System.Convert.ToDecimal(oCreditMemo.Subtotal))
                            SQLInsert &= ",Subtotal"
                            SQLValue &= ",@Subtotal"
                        End If
                        If oCreditMemo.ItemSalesTaxRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oCreditMemo.ItemSalesTaxRef_ListID)
                            SQLInsert &= ",ItemSalesTaxRef_ListID"
                            SQLValue &= ",@ItemSalesTaxRef_ListID"
                        End If
                        If oCreditMemo.ItemSalesTaxRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oCreditMemo.ItemSalesTaxRef_FullName)
                            SQLInsert &= ",ItemSalesTaxRef_FullName"
                            SQLValue &= ",@ItemSalesTaxRef_FullName"
                        End If
                        If oCreditMemo.SalesTaxPercentage <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesTaxPercentage", System.Convert.ToDecimal(oCreditMemo.SalesTaxPercentage))
                            SQLInsert &= ",SalesTaxPercentage"
                            SQLValue &= ",@SalesTaxPercentage"
                        End If
                        If oCreditMemo.SalesTaxTotal <> "" Then
                            commandMySQL.Parameters.AddWithValue("@SalesTaxTotal", System.Convert.ToDecimal(oCreditMemo.SalesTaxTotal))
                            SQLInsert &= ",SalesTaxTotal"
                            SQLValue &= ",@SalesTaxTotal"
                        End If
                        ' TotalAmount is stored as received and is not computed from Subtotal and
                        ' SalesTaxTotal.
                        If oCreditMemo.TotalAmount <> "" Then
                            commandMySQL.Parameters.AddWithValue("@TotalAmount", System.Convert.ToDecimal(oCreditMemo.TotalAmount))
                            SQLInsert &= ",TotalAmount"
                            SQLValue &= ",@TotalAmount"
                        End If
                        If oCreditMemo.CreditRemaining <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CreditRemaining", System.Convert.ToDecimal(oCreditMemo.CreditRemaining))
                            SQLInsert &= ",CreditRemaining"
                            SQLValue &= ",@CreditRemaining"
                        End If
                        If oCreditMemo.CurrencyRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CurrencyRef_ListID", oCreditMemo.CurrencyRef_ListID)
                            SQLInsert &= ",CurrencyRef_ListID"
                            SQLValue &= ",@CurrencyRef_ListID"
                        End If
                        If oCreditMemo.CurrencyRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CurrencyRef_FullName", oCreditMemo.CurrencyRef_FullName)
                            SQLInsert &= ",CurrencyRef_FullName"
                            SQLValue &= ",@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is listed only when present, and no amount is converted
                        ' with it.
                        If oCreditMemo.ExchangeRate <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(oCreditMemo.ExchangeRate))
                            SQLInsert &= ",ExchangeRate"
                            SQLValue &= ",@ExchangeRate"
                        End If
                        If oCreditMemo.CreditRemainingInHomeCurrency <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CreditRemainingInHomeCurrency", System.Convert.ToDecimal(oCreditMemo.CreditRemainingInHomeCurrency))
                            SQLInsert &= ",CreditRemainingInHomeCurrency"
                            SQLValue &= ",@CreditRemainingInHomeCurrency"
                        End If
                        ' Memo is left out when empty, so an inserted row gets the column default
                        ' while an updated row gets NULL.
                        If oCreditMemo.Memo <> "" Then
                            commandMySQL.Parameters.AddWithValue("@Memo", oCreditMemo.Memo)
                            SQLInsert &= ",Memo"
                            SQLValue &= ",@Memo"
                        End If
                        If oCreditMemo.CustomerMsgRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerMsgRef_ListID", oCreditMemo.CustomerMsgRef_ListID)
                            SQLInsert &= ",CustomerMsgRef_ListID"
                            SQLValue &= ",@CustomerMsgRef_ListID"
                        End If
                        If oCreditMemo.CustomerMsgRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomerMsgRef_FullName", oCreditMemo.CustomerMsgRef_FullName)
                            SQLInsert &= ",CustomerMsgRef_FullName"
                            SQLValue &= ",@CustomerMsgRef_FullName"
                        End If
                        ' IsToBePrinted accepts only "True" or "False" in any letter case. Any
                        ' other text throws and skips the memo.
                        If oCreditMemo.IsToBePrinted <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsToBePrinted", System.Convert.ToBoolean(oCreditMemo.IsToBePrinted))
                            SQLInsert &= ",IsToBePrinted"
                            SQLValue &= ",@IsToBePrinted"
                        End If
                        If oCreditMemo.IsToBeEmailed <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsToBeEmailed", System.Convert.ToBoolean(oCreditMemo.IsToBeEmailed))
                            SQLInsert &= ",IsToBeEmailed"
                            SQLValue &= ",@IsToBeEmailed"
                        End If
                        If oCreditMemo.IsTaxIncluded <> "" Then
                            commandMySQL.Parameters.AddWithValue("@IsTaxIncluded", System.Convert.ToBoolean(oCreditMemo.IsTaxIncluded))
                            SQLInsert &= ",IsTaxIncluded"
                            SQLValue &= ",@IsTaxIncluded"
                        End If
                        ' This pair uses the same present-only rule as in the UPDATE, so both
                        ' branches treat the customer sales tax code alike.
                        If oCreditMemo.CustSalesTaxCodeRef_ListID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oCreditMemo.CustSalesTaxCodeRef_ListID)
                            SQLInsert &= ",CustSalesTaxCodeRef_ListID"
                            SQLValue &= ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If oCreditMemo.CustSalesTaxCodeRef_FullName <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oCreditMemo.CustSalesTaxCodeRef_FullName)
                            SQLInsert &= ",CustSalesTaxCodeRef_FullName"
                            SQLValue &= ",@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is listed only when present here, while the UPDATE always writes
                        ' it.
                        If oCreditMemo.Other <> "" Then
                            commandMySQL.Parameters.AddWithValue("@Other", oCreditMemo.Other)
                            SQLInsert &= ",Other"
                            SQLValue &= ",@Other"
                        End If
                        ' ExternalGUID is listed only when present, and its format is not checked.
                        If oCreditMemo.ExternalGUID <> "" Then
                            commandMySQL.Parameters.AddWithValue("@ExternalGUID", oCreditMemo.ExternalGUID)
                            SQLInsert &= ",ExternalGUID"
                            SQLValue &= ",@ExternalGUID"
                        End If
                        If oCreditMemo.CustomField1 <> "" Then
                            ' The custom fields are always listed, with DBNull for empty ones, so
                            ' every INSERT ends with CustomField1 to CustomField15, followed by
                            ' UserData when it is present.
                            commandMySQL.Parameters.AddWithValue("@CustomField1", oCreditMemo.CustomField1)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField1"
                        SQLValue &= ",@CustomField1"
                        If oCreditMemo.CustomField2 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField2", oCreditMemo.CustomField2)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField2"
                        SQLValue &= ",@CustomField2"
                        If oCreditMemo.CustomField3 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField3", oCreditMemo.CustomField3)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField3"
                        SQLValue &= ",@CustomField3"
                        If oCreditMemo.CustomField4 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField4", oCreditMemo.CustomField4)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField4"
                        SQLValue &= ",@CustomField4"
                        If oCreditMemo.CustomField5 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField5", oCreditMemo.CustomField5)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField5"
                        SQLValue &= ",@CustomField5"
                        If oCreditMemo.CustomField6 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField6", oCreditMemo.CustomField6)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField6"
                        SQLValue &= ",@CustomField6"
                        If oCreditMemo.CustomField7 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField7", oCreditMemo.CustomField7)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField7"
                        SQLValue &= ",@CustomField7"
                        If oCreditMemo.CustomField8 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField8", oCreditMemo.CustomField8)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField8"
                        SQLValue &= ",@CustomField8"
                        If oCreditMemo.CustomField9 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField9", oCreditMemo.CustomField9)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField9"
                        SQLValue &= ",@CustomField9"
                        If oCreditMemo.CustomField10 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField10", oCreditMemo.CustomField10)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField10"
                        SQLValue &= ",@CustomField10"
                        If oCreditMemo.CustomField11 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField11", oCreditMemo.CustomField11)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField11"
                        SQLValue &= ",@CustomField11"
                        If oCreditMemo.CustomField12 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField12", oCreditMemo.CustomField12)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField12"
                        SQLValue &= ",@CustomField12"
                        If oCreditMemo.CustomField13 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField13", oCreditMemo.CustomField13)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField13"
                        SQLValue &= ",@CustomField13"
                        If oCreditMemo.CustomField14 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField14", oCreditMemo.CustomField14)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField14"
                        SQLValue &= ",@CustomField14"
                        If oCreditMemo.CustomField15 <> "" Then
                            commandMySQL.Parameters.AddWithValue("@CustomField15", oCreditMemo.CustomField15)
                        Else
                            commandMySQL.Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        SQLInsert &= ",CustomField15"
                        SQLValue &= ",@CustomField15"
                        ' UserData is the last column, listed only when non-empty, and independent
                        ' of gSupportUserDataField.
                        If oCreditMemo.UserData <> "" Then
                            commandMySQL.Parameters.AddWithValue("@UserData", oCreditMemo.UserData)
                            SQLInsert &= ",UserData"
                            SQLValue &= ",@UserData"
                        End If
                        ' For a memo with only TxnID and RefNumber filled and no UserData, this
                        ' gives INSERT INTO creditmemo (
                        ' TxnID,RefNumber,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@RefNumber,@CustomField1,...,@CustomField15 ).
                        SQLWhere &= SQLInsert & " ) VALUES ( " & SQLValue & " )"
                        ' The connection is only needed when the command runs, so assigning it
                        ' after the parameters changes nothing in what is sent.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLWhere
                    End With
                    ' A duplicate key or any other server error here throws into the Catch, so the
                    ' memo is logged and gRowsAdded is not increased.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposed before gRowsAdded moves, so a failure in the line above skips both
                    ' this and the increment.
                    commandMySQL.Dispose()

                    ' Reached only when ExecuteNonQuery returned without throwing. The number of
                    ' affected rows it returns is not checked.
                    GlobalVariable.gRowsAdded += 1
                End If

                ' Reports the memos written so far against gtotalRecord. A memo that fails adds to
                ' neither counter, so after any error the first number ends below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' These lines run only after the memo's own row was written, so the children of a
                ' failed memo are not in these totals. The child passes below still walk the whole
                ' list, failed memos included.
                ctrLinkedTxn += oCreditMemo.linkedTxnList.Count
                ' Example: a memo with 4 top-level lines and one group of 3 lines adds 4 here. The
                ' group's lines are never counted.
                ctrLines += oCreditMemo.creditMemoLineRetList.Count
                ' Adds one per group of the memo, whatever the number of lines inside each group.
                ctrLinesGroup += oCreditMemo.creditMemoLineGroupRetList.Count

            Catch ex As Exception
                ' The log line holds the TxnID, the statement text with parameter names but not
                ' their values, and the error message. If the failure came while the statement was
                ' being built, the text is only as far as it got. The loop then moves on to the
                ' next memo.
                glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & oCreditMemo.TxnID & ". " & SQLWhere & " " & ex.Message, gMyName, False)
                ' One NewError call is made per failed memo, with ex.Message only and no TxnID.
                NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                ' The field holds whichever command was created last for this memo, so this covers
                ' failures from the lookup, the UPDATE and the INSERT alike.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            End Try
        Next

        'Populating Sub Tables
        If gSupportSubTablesPopulate Then
            ' Counts the rows of the current memo within a pass and restarts at zero for each
            ' memo.
            Dim ctrChild As Long

            'LinkedTxn
            For Each oCreditMemo In _creditMemoList
                ' A memo with no linked transactions is skipped before the delete, so any linked
                ' rows already stored for it stay untouched.
                If oCreditMemo.linkedTxnList.Count > 0 Then
                    ' This Try covers one memo's delete and all of its inserts. An error in one
                    ' memo's linked rows does not stop the pass for the memos after it.
                    Try
                        ' Cancel is checked once per memo in each child pass. Exit Sub also skips
                        ' the passes that follow, so a cancel can leave one child table refreshed
                        ' for a memo and the next one not.
                        If gCancel = True Then
                            ' The cancel event is raised in the child passes just as in the memo
                            ' loop, before any delete for this memo.
                            RaiseEvent CancelEvent()
                            ' Rows deleted and inserted for earlier memos in this pass stay as
                            ' they are, and nothing here restores them.
                            Exit Sub
                        End If
                        'Delete old records before Insert
                        DeleteChildRecordFromDB("linkedtxnret", oCreditMemo.TxnID)

                        ' The delete just above removed this memo's old rows inside the same Try.
                        ' If an insert below throws, the memo keeps only the rows inserted before
                        ' the failure, and the rest of its list is not sent.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' Raised once for each memo that has linked rows, after its delete and
                        ' before its first insert.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' Set back to zero for every memo, so the first event of each memo reports
                        ' 1.
                        ctrChild = 0
                        ' Rows are inserted in list order, one statement each, with no batching.
                        For Each oLinkedTxn In oCreditMemo.linkedTxnList
                            ctrChild = ctrChild + 1
                            ' Example: with ctrLinkedTxn at 5 and a first memo holding 3 linked
                            ' items, the events are (1,5), (2,5) and (3,5). A second memo with 2
                            ' items then gives (1,5) and (2,5), so the first number restarts for
                            ' each memo.
                            RaiseEvent ChildRecordEvent(ctrChild, ctrLinkedTxn)

                            ' Both lists are cleared for every row, so each linked row's INSERT
                            ' names only its own non-empty fields.
                            SQLInsert = ""
                            SQLValue = ""
                            ' Each child row gets its own INSERT listing only its non-empty
                            ' fields, built the same way as the memo INSERT.
                            SQLWhere = "INSERT INTO linkedtxnret ( "

                            ' A new command for each row, so the parameters bound for the previous
                            ' row are not present in this one.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' This value comes from the linked item, while the delete above
                                ' used oCreditMemo.TxnID.
                                If oLinkedTxn.TxnID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@TxnID", oLinkedTxn.TxnID)
                                    SQLInsert &= "TxnID"
                                    SQLValue &= "@TxnID"
                                End If
                                ' TxnType is bound as text and not checked against any list of
                                ' types.
                                If oLinkedTxn.TxnType <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@TxnType", oLinkedTxn.TxnType)
                                    SQLInsert &= ",TxnType"
                                    SQLValue &= ",@TxnType"
                                End If
                                If oLinkedTxn.TxnDate <> "" Then
                                    ' A date that Convert.ToDateTime cannot read stops the rest of
                                    ' this memo's linked rows, not just this one.
                                    commandMySQL.Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(oLinkedTxn.TxnDate))
                                    SQLInsert &= ",TxnDate"
                                    SQLValue &= ",@TxnDate"
                                End If
                                ' The linked RefNumber is bound as text, with leading zeros kept.
                                If oLinkedTxn.RefNumber <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@RefNumber", oLinkedTxn.RefNumber)
                                    SQLInsert &= ",RefNumber"
                                    SQLValue &= ",@RefNumber"
                                End If
                                ' LinkType is bound as text and is left to the column default when
                                ' empty.
                                If oLinkedTxn.LinkType <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@LinkType", oLinkedTxn.LinkType)
                                    SQLInsert &= ",LinkType"
                                    SQLValue &= ",@LinkType"
                                End If
                                ' Amount is parsed with the current culture. An unreadable amount
                                ' ends this memo's linked rows through the Catch.
                                If oLinkedTxn.Amount <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(oLinkedTxn.Amount))
                                    SQLInsert &= ",Amount"
                                    SQLValue &= ",@Amount"
                                End If
                                ' PARENT_IDKEY is copied from the item as it is. This method never
                                ' assigns it, so the row gets whatever key the item already
                                ' carries, or the column default when it is empty.
                                If oLinkedTxn.PARENT_IDKEY <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", oLinkedTxn.PARENT_IDKEY)
                                    SQLInsert &= ",PARENT_IDKEY"
                                    SQLValue &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number, and any other value, 0
                                ' included, is written. It is sent as text, so 3 goes as "3", and
                                ' MySQL converts it if the column is numeric.
                                If oLinkedTxn.SeqNum <> -1 Then
                                    commandMySQL.Parameters.AddWithValue("@SeqNum", oLinkedTxn.SeqNum.ToString)
                                    SQLInsert &= ",SeqNum"
                                    SQLValue &= ",@SeqNum"
                                End If
                                ' Example: a linked item with TxnID, TxnType, Amount and SeqNum 0
                                ' gives "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount,SeqNum )
                                ' VALUES ( @TxnID,@TxnType,@Amount,@SeqNum )". Linked rows have no
                                ' custom fields, so only filled fields appear.
                                SQLWhere &= SQLInsert & " ) VALUES ( " & SQLValue & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' This text is what the Catch logs for the memo if this row fails.
                                .CommandText = SQLWhere
                            End With
                            ' Each row is sent as soon as it is built, so rows inserted before a
                            ' failure stay.
                            commandMySQL.ExecuteNonQuery()
                            ' Disposed after each row, before the next row's command is created.
                            commandMySQL.Dispose()

                        Next
                        ' An empty name marks the end of this child table for the current memo.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Only the rest of this memo's linked rows are lost, and the pass carries
                        ' on with the next memo.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & oCreditMemo.TxnID & ". " & SQLWhere & " " & ex.Message, gMyName, False)
                        ' One NewError call is made per memo whose linked rows failed, not per
                        ' row, since the loop stops at the first failure. The closing
                        ' ChildTableEvent is not raised for that memo.
                        NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                    End Try
                End If
            Next

            'CreditMemoLineRet
            For Each oCreditMemo In _creditMemoList
                ' The same rule applies here: a memo with no lines is skipped with its delete, so
                ' the lines stored for it remain.
                If oCreditMemo.creditMemoLineRetList.Count > 0 Then
                    ' This pass has the same shape as the linked pass: one Try per memo around its
                    ' delete and its line inserts.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete old records before Insert
                        DeleteChildRecordFromDB("creditmemolineret", oCreditMemo.TxnID)

                        ' Paired with the empty-name event after the loop. A failure skips the
                        ' empty-name event for this memo.
                        RaiseEvent ChildTableEvent("CreditMemoLineRet")
                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")

                        ' Restarts at zero for every memo, as in the linked pass.
                        ctrChild = 0
                        For Each oCreditMemoLine In oCreditMemo.creditMemoLineRetList
                            ctrChild = ctrChild + 1
                            ' ctrLines leaves out lines inside groups, so the total shown counts
                            ' only top-level lines.
                            RaiseEvent ChildRecordEvent(ctrChild, ctrLines)

                            SQLInsert = ""
                            SQLValue = ""
                            ' Lines held by a line group are not in this loop. They are written in
                            ' the group pass below, into this same creditmemolineret table.
                            SQLWhere = "INSERT INTO creditmemolineret ( "

                            ' A new command for each line keeps the previous line's parameters out
                            ' of this statement.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' When present, TxnLineID is listed first and is the only entry of
                                ' this INSERT with no leading comma.
                                If oCreditMemoLine.TxnLineID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@TxnLineID", oCreditMemoLine.TxnLineID)
                                    SQLInsert &= "TxnLineID"
                                    SQLValue &= "@TxnLineID"
                                End If
                                ' Each half of the ItemRef pair is listed only when it has text,
                                ' so either can fall to the column default.
                                If oCreditMemoLine.ItemRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ItemRef_ListID", oCreditMemoLine.ItemRef_ListID)
                                    SQLInsert &= ",ItemRef_ListID"
                                    SQLValue &= ",@ItemRef_ListID"
                                End If
                                If oCreditMemoLine.ItemRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ItemRef_FullName", oCreditMemoLine.ItemRef_FullName)
                                    SQLInsert &= ",ItemRef_FullName"
                                    SQLValue &= ",@ItemRef_FullName"
                                End If
                                If oCreditMemoLine.Desc <> "" Then
                                    ' The Desc property is written to the column Description. DESC
                                    ' is a reserved word in MySQL and would need quoting as a
                                    ' column name.
                                    commandMySQL.Parameters.AddWithValue("@Description", oCreditMemoLine.Desc)
                                    SQLInsert &= ",Description"
                                    SQLValue &= ",@Description"
                                End If
                                ' An empty Quantity leaves the column to its default. Under a
                                ' culture with "." as the decimal separator, "2.5" is bound as
                                ' 2.5.
                                If oCreditMemoLine.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount all go
                                    ' through Convert.ToDecimal with the current culture, and one
                                    ' unreadable value ends this memo's line inserts.
                                    commandMySQL.Parameters.AddWithValue("@Quantity", System.Convert.ToDecimal(oCreditMemoLine.Quantity))
                                    SQLInsert &= ",Quantity"
                                    SQLValue &= ",@Quantity"
                                End If
                                ' UnitOfMeasure is bound as text and not checked against the
                                ' OverrideUOMSetRef that follows.
                                If oCreditMemoLine.UnitOfMeasure <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@UnitOfMeasure", oCreditMemoLine.UnitOfMeasure)
                                    SQLInsert &= ",UnitOfMeasure"
                                    SQLValue &= ",@UnitOfMeasure"
                                End If
                                ' The OverrideUOMSetRef pair is listed only when present, each
                                ' half on its own.
                                If oCreditMemoLine.OverrideUOMSetRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oCreditMemoLine.OverrideUOMSetRef_ListID)
                                    SQLInsert &= ",OverrideUOMSetRef_ListID"
                                    SQLValue &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If oCreditMemoLine.OverrideUOMSetRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oCreditMemoLine.OverrideUOMSetRef_FullName)
                                    SQLInsert &= ",OverrideUOMSetRef_FullName"
                                    SQLValue &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate is parsed as a decimal with the current culture.
                                If oCreditMemoLine.Rate <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Rate", System.Convert.ToDecimal(oCreditMemoLine.Rate))
                                    SQLInsert &= ",Rate"
                                    SQLValue &= ",@Rate"
                                End If
                                If oCreditMemoLine.RatePercent <> "" Then
                                    ' Stored as given, so "10" is stored as 10, not 0.10.
                                    commandMySQL.Parameters.AddWithValue("@RatePercent", System.Convert.ToDecimal(oCreditMemoLine.RatePercent))
                                    SQLInsert &= ",RatePercent"
                                    SQLValue &= ",@RatePercent"
                                End If
                                ' The line's ClassRef is independent of the memo's ClassRef and is
                                ' not copied from it when empty.
                                If oCreditMemoLine.ClassRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ClassRef_ListID", oCreditMemoLine.ClassRef_ListID)
                                    SQLInsert &= ",ClassRef_ListID"
                                    SQLValue &= ",@ClassRef_ListID"
                                End If
                                If oCreditMemoLine.ClassRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ClassRef_FullName", oCreditMemoLine.ClassRef_FullName)
                                    SQLInsert &= ",ClassRef_FullName"
                                    SQLValue &= ",@ClassRef_FullName"
                                End If
                                ' Example: Quantity "2", Rate "5" and Amount "9" are bound as 2, 5
                                ' and 9. The amount is never worked out from the other two or
                                ' checked against them.
                                If oCreditMemoLine.Amount <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(oCreditMemoLine.Amount))
                                    SQLInsert &= ",Amount"
                                    SQLValue &= ",@Amount"
                                End If
                                ' TaxAmount is stored as received and is not derived from the
                                ' line's Amount or tax code.
                                If oCreditMemoLine.TaxAmount <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@TaxAmount", System.Convert.ToDecimal(oCreditMemoLine.TaxAmount))
                                    SQLInsert &= ",TaxAmount"
                                    SQLValue &= ",@TaxAmount"
                                End If
                                ' The InvSiteRef pair is listed only when present.
                                If oCreditMemoLine.InvSiteRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@InvSiteRef_ListID", oCreditMemoLine.InvSiteRef_ListID)
                                    SQLInsert &= ",InvSiteRef_ListID"
                                    SQLValue &= ",@InvSiteRef_ListID"
                                End If
                                If oCreditMemoLine.InvSiteRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@InvSiteRef_FullName", oCreditMemoLine.InvSiteRef_FullName)
                                    SQLInsert &= ",InvSiteRef_FullName"
                                    SQLValue &= ",@InvSiteRef_FullName"
                                End If
                                ' The InvSiteLocRef pair follows the same present-only rule as the
                                ' site pair above it.
                                If oCreditMemoLine.InvSiteLocRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@InvSiteLocRef_ListID", oCreditMemoLine.InvSiteLocRef_ListID)
                                    SQLInsert &= ",InvSiteLocRef_ListID"
                                    SQLValue &= ",@InvSiteLocRef_ListID"
                                End If
                                If oCreditMemoLine.InvSiteLocRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@InvSiteLocRef_FullName", oCreditMemoLine.InvSiteLocRef_FullName)
                                    SQLInsert &= ",InvSiteLocRef_FullName"
                                    SQLValue &= ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber is bound as text, so digit-only serials keep any
                                ' leading zeros.
                                If oCreditMemoLine.SerialNumber <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@SerialNumber", oCreditMemoLine.SerialNumber)
                                    SQLInsert &= ",SerialNumber"
                                    SQLValue &= ",@SerialNumber"
                                End If
                                ' LotNumber is bound as text under the same rule.
                                If oCreditMemoLine.LotNumber <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@LotNumber", oCreditMemoLine.LotNumber)
                                    SQLInsert &= ",LotNumber"
                                    SQLValue &= ",@LotNumber"
                                End If
                                ' ServiceDate is bound as a DateTime. A date-only string becomes
                                ' midnight of that day.
                                If oCreditMemoLine.ServiceDate <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ServiceDate", System.Convert.ToDateTime(oCreditMemoLine.ServiceDate))
                                    SQLInsert &= ",ServiceDate"
                                    SQLValue &= ",@ServiceDate"
                                End If
                                ' The SalesTaxCodeRef pair is listed only when present, each half
                                ' on its own.
                                If oCreditMemoLine.SalesTaxCodeRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oCreditMemoLine.SalesTaxCodeRef_ListID)
                                    SQLInsert &= ",SalesTaxCodeRef_ListID"
                                    SQLValue &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If oCreditMemoLine.SalesTaxCodeRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oCreditMemoLine.SalesTaxCodeRef_FullName)
                                    SQLInsert &= ",SalesTaxCodeRef_FullName"
                                    SQLValue &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If oCreditMemoLine.IsTaxable <> "" Then
                                    ' Accepts only "True" or "False" in any letter case. Any other
                                    ' text throws and ends this memo's line inserts.
                                    commandMySQL.Parameters.AddWithValue("@IsTaxable", System.Convert.ToBoolean(oCreditMemoLine.IsTaxable))
                                    SQLInsert &= ",IsTaxable"
                                    SQLValue &= ",@IsTaxable"
                                End If
                                ' Other1 and Other2 are free text, each listed only when present.
                                If oCreditMemoLine.Other1 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Other1", oCreditMemoLine.Other1)
                                    SQLInsert &= ",Other1"
                                    SQLValue &= ",@Other1"
                                End If
                                If oCreditMemoLine.Other2 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Other2", oCreditMemoLine.Other2)
                                    SQLInsert &= ",Other2"
                                    SQLValue &= ",@Other2"
                                End If
                                If oCreditMemoLine.CCTII_CreditCardNumber <> "" Then
                                    ' The card fields are copied as the text received, except the
                                    ' month, year, result code, grouping code and stamp, which are
                                    ' parsed as integers.
                                    commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardNumber", oCreditMemoLine.CCTII_CreditCardNumber)
                                    SQLInsert &= ",CCTII_CreditCardNumber"
                                    SQLValue &= ",@CCTII_CreditCardNumber"
                                End If
                                If oCreditMemoLine.CCTII_ExpirationMonth <> "" Then
                                    ' A value of only spaces passes the empty check above but
                                    ' throws a FormatException here. "07" is stored as 7.
                                    commandMySQL.Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oCreditMemoLine.CCTII_ExpirationMonth))
                                    SQLInsert &= ",CCTII_ExpirationMonth"
                                    SQLValue &= ",@CCTII_ExpirationMonth"
                                End If
                                ' Integer.Parse does no year expansion, so "27" is stored as 27,
                                ' not as a four-digit year.
                                If oCreditMemoLine.CCTII_ExpirationYear <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oCreditMemoLine.CCTII_ExpirationYear))
                                    SQLInsert &= ",CCTII_ExpirationYear"
                                    SQLValue &= ",@CCTII_ExpirationYear"
                                End If
                                ' The card holder's name is bound as text exactly as received.
                                If oCreditMemoLine.CCTII_NameOnCard <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_NameOnCard", oCreditMemoLine.CCTII_NameOnCard)
                                    SQLInsert &= ",CCTII_NameOnCard"
                                    SQLValue &= ",@CCTII_NameOnCard"
                                End If
                                If oCreditMemoLine.CCTII_CreditCardAddress <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardAddress", oCreditMemoLine.CCTII_CreditCardAddress)
                                    SQLInsert &= ",CCTII_CreditCardAddress"
                                    SQLValue &= ",@CCTII_CreditCardAddress"
                                End If
                                If oCreditMemoLine.CCTII_CreditCardPostalCode <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oCreditMemoLine.CCTII_CreditCardPostalCode)
                                    SQLInsert &= ",CCTII_CreditCardPostalCode"
                                    SQLValue &= ",@CCTII_CreditCardPostalCode"
                                End If
                                ' CommercialCardCode is bound as text, not parsed.
                                If oCreditMemoLine.CCTII_CommercialCardCode <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_CommercialCardCode", oCreditMemoLine.CCTII_CommercialCardCode)
                                    SQLInsert &= ",CCTII_CommercialCardCode"
                                    SQLValue &= ",@CCTII_CommercialCardCode"
                                End If
                                ' TransactionMode is bound as text and not checked against any set
                                ' of values.
                                If oCreditMemoLine.CCTII_TransactionMode <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_TransactionMode", oCreditMemoLine.CCTII_TransactionMode)
                                    SQLInsert &= ",CCTII_TransactionMode"
                                    SQLValue &= ",@CCTII_TransactionMode"
                                End If
                                If oCreditMemoLine.CCTII_CreditCardTxnType <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardTxnType", oCreditMemoLine.CCTII_CreditCardTxnType)
                                    SQLInsert &= ",CCTII_CreditCardTxnType"
                                    SQLValue &= ",@CCTII_CreditCardTxnType"
                                End If
                                ' Integer.Parse accepts a leading sign, so "0" is bound as 0 and
                                ' "-1" as -1, while "1.0" throws.
                                If oCreditMemoLine.CCTRI_ResultCode <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oCreditMemoLine.CCTRI_ResultCode))
                                    SQLInsert &= ",CCTRI_ResultCode"
                                    SQLValue &= ",@CCTRI_ResultCode"
                                End If
                                ' ResultMessage is free text, listed only when present.
                                If oCreditMemoLine.CCTRI_ResultMessage <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_ResultMessage", oCreditMemoLine.CCTRI_ResultMessage)
                                    SQLInsert &= ",CCTRI_ResultMessage"
                                    SQLValue &= ",@CCTRI_ResultMessage"
                                End If
                                ' CreditCardTransID is bound as text, not parsed, so a digit-only
                                ' ID keeps its leading zeros.
                                If oCreditMemoLine.CCTRI_CreditCardTransID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_CreditCardTransID", oCreditMemoLine.CCTRI_CreditCardTransID)
                                    SQLInsert &= ",CCTRI_CreditCardTransID"
                                    SQLValue &= ",@CCTRI_CreditCardTransID"
                                End If
                                If oCreditMemoLine.CCTRI_MerchantAccountNumber <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oCreditMemoLine.CCTRI_MerchantAccountNumber)
                                    SQLInsert &= ",CCTRI_MerchantAccountNumber"
                                    SQLValue &= ",@CCTRI_MerchantAccountNumber"
                                End If
                                If oCreditMemoLine.CCTRI_AuthorizationCode <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_AuthorizationCode", oCreditMemoLine.CCTRI_AuthorizationCode)
                                    SQLInsert &= ",CCTRI_AuthorizationCode"
                                    SQLValue &= ",@CCTRI_AuthorizationCode"
                                End If
                                If oCreditMemoLine.CCTRI_AVSStreet <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_AVSStreet", oCreditMemoLine.CCTRI_AVSStreet)
                                    SQLInsert &= ",CCTRI_AVSStreet"
                                    SQLValue &= ",@CCTRI_AVSStreet"
                                End If
                                If oCreditMemoLine.CCTRI_AVSZip <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_AVSZip", oCreditMemoLine.CCTRI_AVSZip)
                                    SQLInsert &= ",CCTRI_AVSZip"
                                    SQLValue &= ",@CCTRI_AVSZip"
                                End If
                                If oCreditMemoLine.CCTRI_CardSecurityCodeMatch <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oCreditMemoLine.CCTRI_CardSecurityCodeMatch)
                                    SQLInsert &= ",CCTRI_CardSecurityCodeMatch"
                                    SQLValue &= ",@CCTRI_CardSecurityCodeMatch"
                                End If
                                ' ReconBatchID is bound as text.
                                If oCreditMemoLine.CCTRI_ReconBatchID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_ReconBatchID", oCreditMemoLine.CCTRI_ReconBatchID)
                                    SQLInsert &= ",CCTRI_ReconBatchID"
                                    SQLValue &= ",@CCTRI_ReconBatchID"
                                End If
                                ' PaymentGroupingCode is parsed as a 32-bit integer. A value with
                                ' a group separator, such as "1,000", throws and ends this memo's
                                ' line inserts.
                                If oCreditMemoLine.CCTRI_PaymentGroupingCode <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oCreditMemoLine.CCTRI_PaymentGroupingCode))
                                    SQLInsert &= ",CCTRI_PaymentGroupingCode"
                                    SQLValue &= ",@CCTRI_PaymentGroupingCode"
                                End If
                                ' PaymentStatus is bound as text.
                                If oCreditMemoLine.CCTRI_PaymentStatus <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_PaymentStatus", oCreditMemoLine.CCTRI_PaymentStatus)
                                    SQLInsert &= ",CCTRI_PaymentStatus"
                                    SQLValue &= ",@CCTRI_PaymentStatus"
                                End If
                                If oCreditMemoLine.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' Read with Convert.ToDateTime under the current culture, like
                                    ' the other dates.
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", System.Convert.ToDateTime(oCreditMemoLine.CCTRI_TxnAuthorizationTime))
                                    SQLInsert &= ",CCTRI_TxnAuthorizationTime"
                                    SQLValue &= ",@CCTRI_TxnAuthorizationTime"
                                End If
                                If oCreditMemoLine.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' Parsed as a 32-bit integer, so a stamp above 2147483647
                                    ' throws an OverflowException and ends this memo's line
                                    ' inserts.
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oCreditMemoLine.CCTRI_TxnAuthorizationStamp))
                                    SQLInsert &= ",CCTRI_TxnAuthorizationStamp"
                                    SQLValue &= ",@CCTRI_TxnAuthorizationStamp"
                                End If
                                ' ClientTransID is the last card field and is bound as text.
                                If oCreditMemoLine.CCTRI_ClientTransID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CCTRI_ClientTransID", oCreditMemoLine.CCTRI_ClientTransID)
                                    SQLInsert &= ",CCTRI_ClientTransID"
                                    SQLValue &= ",@CCTRI_ClientTransID"
                                End If
                                ' The custom fields are always in the column list, with DBNull for
                                ' empty ones.
                                If oCreditMemoLine.CustomField1 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField1", oCreditMemoLine.CustomField1)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField1"
                                SQLValue &= ",@CustomField1"
                                If oCreditMemoLine.CustomField2 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField2", oCreditMemoLine.CustomField2)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField2"
                                SQLValue &= ",@CustomField2"
                                If oCreditMemoLine.CustomField3 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField3", oCreditMemoLine.CustomField3)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField3"
                                SQLValue &= ",@CustomField3"
                                If oCreditMemoLine.CustomField4 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField4", oCreditMemoLine.CustomField4)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField4"
                                SQLValue &= ",@CustomField4"
                                If oCreditMemoLine.CustomField5 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField5", oCreditMemoLine.CustomField5)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField5"
                                SQLValue &= ",@CustomField5"
                                If oCreditMemoLine.CustomField6 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField6", oCreditMemoLine.CustomField6)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField6"
                                SQLValue &= ",@CustomField6"
                                If oCreditMemoLine.CustomField7 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField7", oCreditMemoLine.CustomField7)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField7"
                                SQLValue &= ",@CustomField7"
                                If oCreditMemoLine.CustomField8 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField8", oCreditMemoLine.CustomField8)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField8"
                                SQLValue &= ",@CustomField8"
                                If oCreditMemoLine.CustomField9 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField9", oCreditMemoLine.CustomField9)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField9"
                                SQLValue &= ",@CustomField9"
                                If oCreditMemoLine.CustomField10 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField10", oCreditMemoLine.CustomField10)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField10"
                                SQLValue &= ",@CustomField10"
                                If oCreditMemoLine.CustomField11 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField11", oCreditMemoLine.CustomField11)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField11"
                                SQLValue &= ",@CustomField11"
                                If oCreditMemoLine.CustomField12 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField12", oCreditMemoLine.CustomField12)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField12"
                                SQLValue &= ",@CustomField12"
                                If oCreditMemoLine.CustomField13 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField13", oCreditMemoLine.CustomField13)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField13"
                                SQLValue &= ",@CustomField13"
                                If oCreditMemoLine.CustomField14 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField14", oCreditMemoLine.CustomField14)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField14"
                                SQLValue &= ",@CustomField14"
                                If oCreditMemoLine.CustomField15 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField15", oCreditMemoLine.CustomField15)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField15"
                                SQLValue &= ",@CustomField15"
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are listed only when not
                                ' empty, so a missing key takes the column default.
                                If oCreditMemoLine.PARENT_IDKEY <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", oCreditMemoLine.PARENT_IDKEY)
                                    SQLInsert &= ",PARENT_IDKEY"
                                    SQLValue &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is taken from the line as it is. Nothing in
                                ' this pass assigns it.
                                If oCreditMemoLine.GroupPARENT_IDKEY <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", oCreditMemoLine.GroupPARENT_IDKEY)
                                    SQLInsert &= ",GroupPARENT_IDKEY"
                                    SQLValue &= ",@GroupPARENT_IDKEY"
                                End If
                                ' The same rule as the linked rows applies: -1 leaves SeqNum out,
                                ' and any other value is sent as text.
                                If oCreditMemoLine.SeqNum <> -1 Then
                                    commandMySQL.Parameters.AddWithValue("@SeqNum", oCreditMemoLine.SeqNum.ToString)
                                    SQLInsert &= ",SeqNum"
                                    SQLValue &= ",@SeqNum"
                                End If
                                ' Because the fifteen custom fields are always listed, every line
                                ' INSERT has at least fifteen columns, even when the line has no
                                ' other data.
                                SQLWhere &= SQLInsert & " ) VALUES ( " & SQLValue & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLWhere
                            End With
                            ' Each line is sent as soon as it is built. Lines sent before a
                            ' failure stay, and the Catch stops the rest of this memo's lines.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' Raised only when every top-level line of the memo went in without an
                        ' exception.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log carries the memo's TxnID, not the line's TxnLineID. The logged
                        ' statement text shows how far the failing line's columns were built.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & oCreditMemo.TxnID & ". " & SQLWhere & " " & ex.Message, gMyName, False)
                        ' NewError is called once for the memo whose lines failed, with the
                        ' message only.
                        NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                    End Try
                End If
            Next

            'CreditMemoLineGroupRet
            For Each oCreditMemo In _creditMemoList
                ' A memo with no line groups is skipped with its delete, so the group rows stored
                ' for it remain.
                If oCreditMemo.creditMemoLineGroupRetList.Count > 0 Then
                    ' Same shape again: one Try per memo around the delete of its group rows and
                    ' the inserts of its groups and their lines.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete old records before Insert
                        DeleteChildRecordFromDB("creditmemolinegroupret", oCreditMemo.TxnID)

                        ' Raised once per memo that has groups. The lines inside the groups raise
                        ' no table event of their own.
                        RaiseEvent ChildTableEvent("CreditMemoLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")

                        ' Restarts at zero for every memo and counts groups, not their lines.
                        ctrChild = 0
                        For Each oCreditMemoLineGroup In oCreditMemo.creditMemoLineGroupRetList
                            ctrChild = ctrChild + 1
                            ' ctrLinesGroup counts only groups, so the lines inserted inside each
                            ' group do not move this progress.
                            RaiseEvent ChildRecordEvent(ctrChild, ctrLinesGroup)

                            ' Cleared for each group so its INSERT names only its own non-empty
                            ' fields.
                            SQLInsert = ""
                            SQLValue = ""
                            ' The group row is written first, then its own lines. A failure in
                            ' either ends this memo's group pass and leaves its later groups
                            ' unwritten.
                            SQLWhere = "INSERT INTO creditmemolinegroupret ( "

                            ' A new command for each group row.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' The same TxnLineID is later passed to
                                ' DeleteChildGroupRecordFromDB for this group. An empty one is
                                ' left out of the INSERT but is still passed there.
                                If oCreditMemoLineGroup.TxnLineID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@TxnLineID", oCreditMemoLineGroup.TxnLineID)
                                    SQLInsert &= "TxnLineID"
                                    SQLValue &= "@TxnLineID"
                                End If
                                ' The ItemGroupRef pair is listed only when present.
                                If oCreditMemoLineGroup.ItemGroupRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ItemGroupRef_ListID", oCreditMemoLineGroup.ItemGroupRef_ListID)
                                    SQLInsert &= ",ItemGroupRef_ListID"
                                    SQLValue &= ",@ItemGroupRef_ListID"
                                End If
                                If oCreditMemoLineGroup.ItemGroupRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ItemGroupRef_FullName", oCreditMemoLineGroup.ItemGroupRef_FullName)
                                    SQLInsert &= ",ItemGroupRef_FullName"
                                    SQLValue &= ",@ItemGroupRef_FullName"
                                End If
                                ' As for lines, the Desc property goes into the Description
                                ' column.
                                If oCreditMemoLineGroup.Desc <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Description", oCreditMemoLineGroup.Desc)
                                    SQLInsert &= ",Description"
                                    SQLValue &= ",@Description"
                                End If
                                ' The group Quantity is parsed with the current culture, and an
                                ' unreadable one ends this memo's group pass.
                                If oCreditMemoLineGroup.Quantity <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@Quantity", System.Convert.ToDecimal(oCreditMemoLineGroup.Quantity))
                                    SQLInsert &= ",Quantity"
                                    SQLValue &= ",@Quantity"
                                End If
                                ' The same boolean rule applies: only "True" or "False" are
                                ' accepted.
                                If oCreditMemoLineGroup.IsPrintItemsInGroup <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@IsPrintItemsInGroup", System.Convert.ToBoolean(oCreditMemoLineGroup.IsPrintItemsInGroup))
                                    SQLInsert &= ",IsPrintItemsInGroup"
                                    SQLValue &= ",@IsPrintItemsInGroup"
                                End If
                                ' The group total is stored as received and is not worked out from
                                ' its lines.
                                If oCreditMemoLineGroup.TotalAmount <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@TotalAmount", System.Convert.ToDecimal(oCreditMemoLineGroup.TotalAmount))
                                    SQLInsert &= ",TotalAmount"
                                    SQLValue &= ",@TotalAmount"
                                End If
                                ' ServiceDate is bound as a DateTime, like the line dates.
                                If oCreditMemoLineGroup.ServiceDate <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@ServiceDate", System.Convert.ToDateTime(oCreditMemoLineGroup.ServiceDate))
                                    SQLInsert &= ",ServiceDate"
                                    SQLValue &= ",@ServiceDate"
                                End If
                                ' The OverrideUOMSetRef pair of the group follows the present-only
                                ' rule.
                                If oCreditMemoLineGroup.OverrideUOMSetRef_ListID <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oCreditMemoLineGroup.OverrideUOMSetRef_ListID)
                                    SQLInsert &= ",OverrideUOMSetRef_ListID"
                                    SQLValue &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If oCreditMemoLineGroup.OverrideUOMSetRef_FullName <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oCreditMemoLineGroup.OverrideUOMSetRef_FullName)
                                    SQLInsert &= ",OverrideUOMSetRef_FullName"
                                    SQLValue &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' UnitOfMeasure is bound as text.
                                If oCreditMemoLineGroup.UnitOfMeasure <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@UnitOfMeasure", oCreditMemoLineGroup.UnitOfMeasure)
                                    SQLInsert &= ",UnitOfMeasure"
                                    SQLValue &= ",@UnitOfMeasure"
                                End If
                                ' The group's fifteen custom fields are always in the column list,
                                ' with DBNull for empty ones, just as for lines.
                                If oCreditMemoLineGroup.CustomField1 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField1", oCreditMemoLineGroup.CustomField1)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField1"
                                SQLValue &= ",@CustomField1"
                                If oCreditMemoLineGroup.CustomField2 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField2", oCreditMemoLineGroup.CustomField2)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField2"
                                SQLValue &= ",@CustomField2"
                                If oCreditMemoLineGroup.CustomField3 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField3", oCreditMemoLineGroup.CustomField3)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField3"
                                SQLValue &= ",@CustomField3"
                                If oCreditMemoLineGroup.CustomField4 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField4", oCreditMemoLineGroup.CustomField4)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField4"
                                SQLValue &= ",@CustomField4"
                                If oCreditMemoLineGroup.CustomField5 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField5", oCreditMemoLineGroup.CustomField5)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField5"
                                SQLValue &= ",@CustomField5"
                                If oCreditMemoLineGroup.CustomField6 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField6", oCreditMemoLineGroup.CustomField6)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField6"
                                SQLValue &= ",@CustomField6"
                                If oCreditMemoLineGroup.CustomField7 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField7", oCreditMemoLineGroup.CustomField7)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField7"
                                SQLValue &= ",@CustomField7"
                                If oCreditMemoLineGroup.CustomField8 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField8", oCreditMemoLineGroup.CustomField8)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField8"
                                SQLValue &= ",@CustomField8"
                                If oCreditMemoLineGroup.CustomField9 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField9", oCreditMemoLineGroup.CustomField9)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField9"
                                SQLValue &= ",@CustomField9"
                                If oCreditMemoLineGroup.CustomField10 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField10", oCreditMemoLineGroup.CustomField10)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField10"
                                SQLValue &= ",@CustomField10"
                                If oCreditMemoLineGroup.CustomField11 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField11", oCreditMemoLineGroup.CustomField11)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField11"
                                SQLValue &= ",@CustomField11"
                                If oCreditMemoLineGroup.CustomField12 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField12", oCreditMemoLineGroup.CustomField12)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField12"
                                SQLValue &= ",@CustomField12"
                                If oCreditMemoLineGroup.CustomField13 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField13", oCreditMemoLineGroup.CustomField13)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField13"
                                SQLValue &= ",@CustomField13"
                                If oCreditMemoLineGroup.CustomField14 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField14", oCreditMemoLineGroup.CustomField14)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField14"
                                SQLValue &= ",@CustomField14"
                                If oCreditMemoLineGroup.CustomField15 <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@CustomField15", oCreditMemoLineGroup.CustomField15)
                                Else
                                    commandMySQL.Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                End If
                                SQLInsert &= ",CustomField15"
                                SQLValue &= ",@CustomField15"
                                ' PARENT_IDKEY is copied from the group as it is and left to the
                                ' default when empty.
                                If oCreditMemoLineGroup.PARENT_IDKEY <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", oCreditMemoLineGroup.PARENT_IDKEY)
                                    SQLInsert &= ",PARENT_IDKEY"
                                    SQLValue &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is taken from the group as it is.
                                If oCreditMemoLineGroup.GroupPARENT_IDKEY <> "" Then
                                    commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", oCreditMemoLineGroup.GroupPARENT_IDKEY)
                                    SQLInsert &= ",GroupPARENT_IDKEY"
                                    SQLValue &= ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out. Any other value is sent as text.
                                If oCreditMemoLineGroup.SeqNum <> -1 Then
                                    commandMySQL.Parameters.AddWithValue("@SeqNum", oCreditMemoLineGroup.SeqNum.ToString)
                                    SQLInsert &= ",SeqNum"
                                    SQLValue &= ",@SeqNum"
                                End If
                                ' Example: a group with TxnLineID, ItemGroupRef_ListID and no
                                ' other data gives "INSERT INTO creditmemolinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,CustomField1,...,CustomField15 )
                                ' VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@CustomField1,...,@CustomField15
                                ' )".
                                SQLWhere &= SQLInsert & " ) VALUES ( " & SQLValue & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLWhere
                            End With
                            ' The group row goes in before any of its lines. A failure in one of
                            ' its lines leaves this group row stored with only the lines inserted
                            ' before it.
                            commandMySQL.ExecuteNonQuery()
                            ' Disposed before the lines loop reuses commandMySQL for each of the
                            ' group's lines.
                            commandMySQL.Dispose()

                            ' DeleteChildGroupRecordFromDB gets the group's TxnLineID rather than
                            ' the memo's TxnID. It is called once per group, after the group row
                            ' is inserted and before that group's lines are.
                            DeleteChildGroupRecordFromDB("creditmemolineret", oCreditMemoLineGroup.TxnLineID)
                            ' The group's lines go into creditmemolineret with the same column
                            ' rules as the line pass above. No cancel check or progress event runs
                            ' for them, so a group that has started runs to its end.
                            For Each oCreditMemoLine In oCreditMemoLineGroup.creditMemoLineRetList
                                ' Reset for each line. This also replaces the group's text in
                                ' SQLWhere, so a failure here logs the line's statement, not the
                                ' group's.
                                SQLInsert = ""
                                SQLValue = ""
                                ' Group lines go into the same table as top-level lines. When a
                                ' memo has groups but no top-level lines, the line pass skipped
                                ' it, so no delete by the memo's TxnID ran on this table for it.
                                SQLWhere = "INSERT INTO creditmemolineret ( "

                                ' A new command for each group line, as in the top-level line
                                ' pass.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()
                                    ' TxnLineID is listed first when present, with no leading
                                    ' comma.
                                    If oCreditMemoLine.TxnLineID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@TxnLineID", oCreditMemoLine.TxnLineID)
                                        SQLInsert &= "TxnLineID"
                                        SQLValue &= "@TxnLineID"
                                    End If
                                    ' The ItemRef pair of a group line is listed only when
                                    ' present, each half on its own.
                                    If oCreditMemoLine.ItemRef_ListID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@ItemRef_ListID", oCreditMemoLine.ItemRef_ListID)
                                        SQLInsert &= ",ItemRef_ListID"
                                        SQLValue &= ",@ItemRef_ListID"
                                    End If
                                    If oCreditMemoLine.ItemRef_FullName <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@ItemRef_FullName", oCreditMemoLine.ItemRef_FullName)
                                        SQLInsert &= ",ItemRef_FullName"
                                        SQLValue &= ",@ItemRef_FullName"
                                    End If
                                    ' Desc goes into the Description column, as in the top-level
                                    ' line pass.
                                    If oCreditMemoLine.Desc <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@Description", oCreditMemoLine.Desc)
                                        SQLInsert &= ",Description"
                                        SQLValue &= ",@Description"
                                    End If
                                    ' Quantity is parsed with the current culture. A failure ends
                                    ' this group and every later group of the memo.
                                    If oCreditMemoLine.Quantity <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@Quantity", System.Convert.ToDecimal(oCreditMemoLine.Quantity))
                                        SQLInsert &= ",Quantity"
                                        SQLValue &= ",@Quantity"
                                    End If
                                    If oCreditMemoLine.UnitOfMeasure <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@UnitOfMeasure", oCreditMemoLine.UnitOfMeasure)
                                        SQLInsert &= ",UnitOfMeasure"
                                        SQLValue &= ",@UnitOfMeasure"
                                    End If
                                    ' The OverrideUOMSetRef pair is listed only when present.
                                    If oCreditMemoLine.OverrideUOMSetRef_ListID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oCreditMemoLine.OverrideUOMSetRef_ListID)
                                        SQLInsert &= ",OverrideUOMSetRef_ListID"
                                        SQLValue &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If oCreditMemoLine.OverrideUOMSetRef_FullName <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oCreditMemoLine.OverrideUOMSetRef_FullName)
                                        SQLInsert &= ",OverrideUOMSetRef_FullName"
                                        SQLValue &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' Rate is parsed as a decimal, as for top-level lines.
                                    If oCreditMemoLine.Rate <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@Rate", System.Convert.ToDecimal(oCreditMemoLine.Rate))
                                        SQLInsert &= ",Rate"
                                        SQLValue &= ",@Rate"
                                    End If
                                    ' RatePercent is stored as given, so "10" stays 10.
                                    If oCreditMemoLine.RatePercent <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@RatePercent", System.Convert.ToDecimal(oCreditMemoLine.RatePercent))
                                        SQLInsert &= ",RatePercent"
                                        SQLValue &= ",@RatePercent"
                                    End If
                                    ' The ClassRef of a group line is not taken from the group or
                                    ' the memo when empty.
                                    If oCreditMemoLine.ClassRef_ListID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@ClassRef_ListID", oCreditMemoLine.ClassRef_ListID)
                                        SQLInsert &= ",ClassRef_ListID"
                                        SQLValue &= ",@ClassRef_ListID"
                                    End If
                                    If oCreditMemoLine.ClassRef_FullName <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@ClassRef_FullName", oCreditMemoLine.ClassRef_FullName)
                                        SQLInsert &= ",ClassRef_FullName"
                                        SQLValue &= ",@ClassRef_FullName"
                                    End If
                                    ' Amount is stored as received and not checked against
                                    ' Quantity and Rate.
                                    If oCreditMemoLine.Amount <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(oCreditMemoLine.Amount))
                                        SQLInsert &= ",Amount"
                                        SQLValue &= ",@Amount"
                                    End If
                                    ' TaxAmount is bound as a decimal when present.
                                    If oCreditMemoLine.TaxAmount <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@TaxAmount", System.Convert.ToDecimal(oCreditMemoLine.TaxAmount))
                                        SQLInsert &= ",TaxAmount"
                                        SQLValue &= ",@TaxAmount"
                                    End If
                                    ' The InvSiteRef pair is listed only when present.
                                    If oCreditMemoLine.InvSiteRef_ListID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@InvSiteRef_ListID", oCreditMemoLine.InvSiteRef_ListID)
                                        SQLInsert &= ",InvSiteRef_ListID"
                                        SQLValue &= ",@InvSiteRef_ListID"
                                    End If
                                    If oCreditMemoLine.InvSiteRef_FullName <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@InvSiteRef_FullName", oCreditMemoLine.InvSiteRef_FullName)
                                        SQLInsert &= ",InvSiteRef_FullName"
                                        SQLValue &= ",@InvSiteRef_FullName"
                                    End If
                                    ' The InvSiteLocRef pair follows the same present-only rule.
                                    If oCreditMemoLine.InvSiteLocRef_ListID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@InvSiteLocRef_ListID", oCreditMemoLine.InvSiteLocRef_ListID)
                                        SQLInsert &= ",InvSiteLocRef_ListID"
                                        SQLValue &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If oCreditMemoLine.InvSiteLocRef_FullName <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@InvSiteLocRef_FullName", oCreditMemoLine.InvSiteLocRef_FullName)
                                        SQLInsert &= ",InvSiteLocRef_FullName"
                                        SQLValue &= ",@InvSiteLocRef_FullName"
                                    End If
                                    ' SerialNumber is bound as text.
                                    If oCreditMemoLine.SerialNumber <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@SerialNumber", oCreditMemoLine.SerialNumber)
                                        SQLInsert &= ",SerialNumber"
                                        SQLValue &= ",@SerialNumber"
                                    End If
                                    If oCreditMemoLine.LotNumber <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@LotNumber", oCreditMemoLine.LotNumber)
                                        SQLInsert &= ",LotNumber"
                                        SQLValue &= ",@LotNumber"
                                    End If
                                    ' ServiceDate is bound as a DateTime. A time-only string gets
                                    ' the current date from Convert.ToDateTime.
                                    If oCreditMemoLine.ServiceDate <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@ServiceDate", System.Convert.ToDateTime(oCreditMemoLine.ServiceDate))
                                        SQLInsert &= ",ServiceDate"
                                        SQLValue &= ",@ServiceDate"
                                    End If
                                    ' The SalesTaxCodeRef pair is listed only when present.
                                    If oCreditMemoLine.SalesTaxCodeRef_ListID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oCreditMemoLine.SalesTaxCodeRef_ListID)
                                        SQLInsert &= ",SalesTaxCodeRef_ListID"
                                        SQLValue &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If oCreditMemoLine.SalesTaxCodeRef_FullName <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oCreditMemoLine.SalesTaxCodeRef_FullName)
                                        SQLInsert &= ",SalesTaxCodeRef_FullName"
                                        SQLValue &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    ' IsTaxable accepts only "True" or "False" in any letter case,
                                    ' and any other text ends the memo's group pass.
                                    If oCreditMemoLine.IsTaxable <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@IsTaxable", System.Convert.ToBoolean(oCreditMemoLine.IsTaxable))
                                        SQLInsert &= ",IsTaxable"
                                        SQLValue &= ",@IsTaxable"
                                    End If
                                    ' Other1 and Other2 are free text, listed only when present.
                                    If oCreditMemoLine.Other1 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@Other1", oCreditMemoLine.Other1)
                                        SQLInsert &= ",Other1"
                                        SQLValue &= ",@Other1"
                                    End If
                                    If oCreditMemoLine.Other2 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@Other2", oCreditMemoLine.Other2)
                                        SQLInsert &= ",Other2"
                                        SQLValue &= ",@Other2"
                                    End If
                                    ' Card fields of group lines follow the same rules as in the
                                    ' top-level line pass. Most are bound as text.
                                    If oCreditMemoLine.CCTII_CreditCardNumber <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardNumber", oCreditMemoLine.CCTII_CreditCardNumber)
                                        SQLInsert &= ",CCTII_CreditCardNumber"
                                        SQLValue &= ",@CCTII_CreditCardNumber"
                                    End If
                                    ' The expiration month is parsed as an integer, so "07" is
                                    ' bound as 7.
                                    If oCreditMemoLine.CCTII_ExpirationMonth <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oCreditMemoLine.CCTII_ExpirationMonth))
                                        SQLInsert &= ",CCTII_ExpirationMonth"
                                        SQLValue &= ",@CCTII_ExpirationMonth"
                                    End If
                                    ' The expiration year is parsed as an integer, with no
                                    ' expansion of two-digit years.
                                    If oCreditMemoLine.CCTII_ExpirationYear <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oCreditMemoLine.CCTII_ExpirationYear))
                                        SQLInsert &= ",CCTII_ExpirationYear"
                                        SQLValue &= ",@CCTII_ExpirationYear"
                                    End If
                                    If oCreditMemoLine.CCTII_NameOnCard <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_NameOnCard", oCreditMemoLine.CCTII_NameOnCard)
                                        SQLInsert &= ",CCTII_NameOnCard"
                                        SQLValue &= ",@CCTII_NameOnCard"
                                    End If
                                    If oCreditMemoLine.CCTII_CreditCardAddress <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardAddress", oCreditMemoLine.CCTII_CreditCardAddress)
                                        SQLInsert &= ",CCTII_CreditCardAddress"
                                        SQLValue &= ",@CCTII_CreditCardAddress"
                                    End If
                                    If oCreditMemoLine.CCTII_CreditCardPostalCode <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oCreditMemoLine.CCTII_CreditCardPostalCode)
                                        SQLInsert &= ",CCTII_CreditCardPostalCode"
                                        SQLValue &= ",@CCTII_CreditCardPostalCode"
                                    End If
                                    If oCreditMemoLine.CCTII_CommercialCardCode <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_CommercialCardCode", oCreditMemoLine.CCTII_CommercialCardCode)
                                        SQLInsert &= ",CCTII_CommercialCardCode"
                                        SQLValue &= ",@CCTII_CommercialCardCode"
                                    End If
                                    If oCreditMemoLine.CCTII_TransactionMode <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_TransactionMode", oCreditMemoLine.CCTII_TransactionMode)
                                        SQLInsert &= ",CCTII_TransactionMode"
                                        SQLValue &= ",@CCTII_TransactionMode"
                                    End If
                                    If oCreditMemoLine.CCTII_CreditCardTxnType <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTII_CreditCardTxnType", oCreditMemoLine.CCTII_CreditCardTxnType)
                                        SQLInsert &= ",CCTII_CreditCardTxnType"
                                        SQLValue &= ",@CCTII_CreditCardTxnType"
                                    End If
                                    ' ResultCode is parsed as an integer and accepts a leading
                                    ' sign.
                                    If oCreditMemoLine.CCTRI_ResultCode <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oCreditMemoLine.CCTRI_ResultCode))
                                        SQLInsert &= ",CCTRI_ResultCode"
                                        SQLValue &= ",@CCTRI_ResultCode"
                                    End If
                                    If oCreditMemoLine.CCTRI_ResultMessage <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_ResultMessage", oCreditMemoLine.CCTRI_ResultMessage)
                                        SQLInsert &= ",CCTRI_ResultMessage"
                                        SQLValue &= ",@CCTRI_ResultMessage"
                                    End If
                                    If oCreditMemoLine.CCTRI_CreditCardTransID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_CreditCardTransID", oCreditMemoLine.CCTRI_CreditCardTransID)
                                        SQLInsert &= ",CCTRI_CreditCardTransID"
                                        SQLValue &= ",@CCTRI_CreditCardTransID"
                                    End If
                                    If oCreditMemoLine.CCTRI_MerchantAccountNumber <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oCreditMemoLine.CCTRI_MerchantAccountNumber)
                                        SQLInsert &= ",CCTRI_MerchantAccountNumber"
                                        SQLValue &= ",@CCTRI_MerchantAccountNumber"
                                    End If
                                    If oCreditMemoLine.CCTRI_AuthorizationCode <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_AuthorizationCode", oCreditMemoLine.CCTRI_AuthorizationCode)
                                        SQLInsert &= ",CCTRI_AuthorizationCode"
                                        SQLValue &= ",@CCTRI_AuthorizationCode"
                                    End If
                                    If oCreditMemoLine.CCTRI_AVSStreet <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_AVSStreet", oCreditMemoLine.CCTRI_AVSStreet)
                                        SQLInsert &= ",CCTRI_AVSStreet"
                                        SQLValue &= ",@CCTRI_AVSStreet"
                                    End If
                                    If oCreditMemoLine.CCTRI_AVSZip <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_AVSZip", oCreditMemoLine.CCTRI_AVSZip)
                                        SQLInsert &= ",CCTRI_AVSZip"
                                        SQLValue &= ",@CCTRI_AVSZip"
                                    End If
                                    If oCreditMemoLine.CCTRI_CardSecurityCodeMatch <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oCreditMemoLine.CCTRI_CardSecurityCodeMatch)
                                        SQLInsert &= ",CCTRI_CardSecurityCodeMatch"
                                        SQLValue &= ",@CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If oCreditMemoLine.CCTRI_ReconBatchID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_ReconBatchID", oCreditMemoLine.CCTRI_ReconBatchID)
                                        SQLInsert &= ",CCTRI_ReconBatchID"
                                        SQLValue &= ",@CCTRI_ReconBatchID"
                                    End If
                                    ' PaymentGroupingCode is parsed as a 32-bit integer.
                                    If oCreditMemoLine.CCTRI_PaymentGroupingCode <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oCreditMemoLine.CCTRI_PaymentGroupingCode))
                                        SQLInsert &= ",CCTRI_PaymentGroupingCode"
                                        SQLValue &= ",@CCTRI_PaymentGroupingCode"
                                    End If
                                    If oCreditMemoLine.CCTRI_PaymentStatus <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_PaymentStatus", oCreditMemoLine.CCTRI_PaymentStatus)
                                        SQLInsert &= ",CCTRI_PaymentStatus"
                                        SQLValue &= ",@CCTRI_PaymentStatus"
                                    End If
                                    ' The authorization time is read with Convert.ToDateTime under
                                    ' the current culture.
                                    If oCreditMemoLine.CCTRI_TxnAuthorizationTime <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", System.Convert.ToDateTime(oCreditMemoLine.CCTRI_TxnAuthorizationTime))
                                        SQLInsert &= ",CCTRI_TxnAuthorizationTime"
                                        SQLValue &= ",@CCTRI_TxnAuthorizationTime"
                                    End If
                                    ' The authorization stamp is parsed as a 32-bit integer, so a
                                    ' value above 2147483647 throws an OverflowException.
                                    If oCreditMemoLine.CCTRI_TxnAuthorizationStamp <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oCreditMemoLine.CCTRI_TxnAuthorizationStamp))
                                        SQLInsert &= ",CCTRI_TxnAuthorizationStamp"
                                        SQLValue &= ",@CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If oCreditMemoLine.CCTRI_ClientTransID <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CCTRI_ClientTransID", oCreditMemoLine.CCTRI_ClientTransID)
                                        SQLInsert &= ",CCTRI_ClientTransID"
                                        SQLValue &= ",@CCTRI_ClientTransID"
                                    End If
                                    ' The fifteen custom fields are always listed for group lines
                                    ' too, with DBNull for empty ones.
                                    If oCreditMemoLine.CustomField1 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField1", oCreditMemoLine.CustomField1)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField1"
                                    SQLValue &= ",@CustomField1"
                                    If oCreditMemoLine.CustomField2 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField2", oCreditMemoLine.CustomField2)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField2"
                                    SQLValue &= ",@CustomField2"
                                    If oCreditMemoLine.CustomField3 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField3", oCreditMemoLine.CustomField3)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField3"
                                    SQLValue &= ",@CustomField3"
                                    If oCreditMemoLine.CustomField4 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField4", oCreditMemoLine.CustomField4)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField4"
                                    SQLValue &= ",@CustomField4"
                                    If oCreditMemoLine.CustomField5 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField5", oCreditMemoLine.CustomField5)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField5"
                                    SQLValue &= ",@CustomField5"
                                    If oCreditMemoLine.CustomField6 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField6", oCreditMemoLine.CustomField6)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField6"
                                    SQLValue &= ",@CustomField6"
                                    If oCreditMemoLine.CustomField7 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField7", oCreditMemoLine.CustomField7)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField7"
                                    SQLValue &= ",@CustomField7"
                                    If oCreditMemoLine.CustomField8 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField8", oCreditMemoLine.CustomField8)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField8"
                                    SQLValue &= ",@CustomField8"
                                    If oCreditMemoLine.CustomField9 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField9", oCreditMemoLine.CustomField9)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField9"
                                    SQLValue &= ",@CustomField9"
                                    If oCreditMemoLine.CustomField10 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField10", oCreditMemoLine.CustomField10)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField10"
                                    SQLValue &= ",@CustomField10"
                                    If oCreditMemoLine.CustomField11 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField11", oCreditMemoLine.CustomField11)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField11"
                                    SQLValue &= ",@CustomField11"
                                    If oCreditMemoLine.CustomField12 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField12", oCreditMemoLine.CustomField12)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField12"
                                    SQLValue &= ",@CustomField12"
                                    If oCreditMemoLine.CustomField13 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField13", oCreditMemoLine.CustomField13)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField13"
                                    SQLValue &= ",@CustomField13"
                                    If oCreditMemoLine.CustomField14 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField14", oCreditMemoLine.CustomField14)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField14"
                                    SQLValue &= ",@CustomField14"
                                    If oCreditMemoLine.CustomField15 <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@CustomField15", oCreditMemoLine.CustomField15)
                                    Else
                                        commandMySQL.Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                    End If
                                    SQLInsert &= ",CustomField15"
                                    SQLValue &= ",@CustomField15"
                                    ' PARENT_IDKEY of a group line is copied as it is. This loop
                                    ' does not set it from the group.
                                    If oCreditMemoLine.PARENT_IDKEY <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", oCreditMemoLine.PARENT_IDKEY)
                                        SQLInsert &= ",PARENT_IDKEY"
                                        SQLValue &= ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY of the line is taken as it is. This loop
                                    ' does not fill it from the group's own keys.
                                    If oCreditMemoLine.GroupPARENT_IDKEY <> "" Then
                                        commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", oCreditMemoLine.GroupPARENT_IDKEY)
                                        SQLInsert &= ",GroupPARENT_IDKEY"
                                        SQLValue &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' The same SeqNum rule applies to lines inside a group.
                                    If oCreditMemoLine.SeqNum <> -1 Then
                                        commandMySQL.Parameters.AddWithValue("@SeqNum", oCreditMemoLine.SeqNum.ToString)
                                        SQLInsert &= ",SeqNum"
                                        SQLValue &= ",@SeqNum"
                                    End If
                                    ' Same assembly as for top-level lines, so a group line with
                                    ' no data still lists the fifteen custom fields.
                                    SQLWhere &= SQLInsert & " ) VALUES ( " & SQLValue & " )"
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLWhere
                                End With
                                ' An error here also stops the remaining groups of this memo,
                                ' because the Catch sits outside both the group loop and the line
                                ' loop.
                                commandMySQL.ExecuteNonQuery()
                                ' Disposed after each group line, before the next line or group
                                ' creates a new command.
                                commandMySQL.Dispose()

                            Next
                        Next
                        ' Raised once, after every group of the memo and their lines are written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log carries the memo's TxnID and the text of the statement that was
                        ' being built, which may belong to a group or to one of its lines.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & oCreditMemo.TxnID & ". " & SQLWhere & " " & ex.Message, gMyName, False)
                        ' One NewError call for the memo, after which the pass moves on to the
                        ' next memo that has groups.
                        NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub

End Class
