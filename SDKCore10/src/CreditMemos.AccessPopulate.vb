Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.Odbc
Imports Oracle.ManagedDataAccess.Client

Partial Public Class CreditMemos

#Region "Populating Database Methods"
    ''' <summary>
    ''' Writes each credit memo into creditmemo. A memo whose TxnID is already stored is updated;
    ''' otherwise it is inserted. When gSupportSubTablesPopulate is set, the memo's rows in
    ''' linkedtxnret, creditmemolineret and creditmemolinegroupret are then rewritten. Every memo
    ''' has its own Try, so a failing memo is logged and reported through NewError, and the loop
    ''' continues with the next one. Nothing runs in a transaction: each statement stands on its
    ''' own, so rows written before a failure or a cancel stay in place. An empty list writes
    ''' nothing and raises no events.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _creditMemoList As List(Of CreditMemo))
        ' Holds only the text of the COUNT lookup. It never reaches the error log, because every
        ' Catch in this method logs SQLcmd instead. When the lookup itself fails, the log
        ' therefore shows the memo's TxnID and the exception message with an empty statement. The
        ' variable gets the same literal for each memo whose lookup runs, and nothing after the
        ' OleDbCommand constructor reads it again. Changing the lookup only touches this text and
        ' its one parameter.
        Dim sql As String = ""
        ' Holds the statement being built for the current row: first the UPDATE or INSERT for a
        ' memo, then each child INSERT in the three passes. It is declared once for the whole
        ' method. It is not cleared at the start of a child pass or before a delete call, so it
        ' holds whatever was last assigned when an exception occurs. Each Catch logs that text. A
        ' logged statement is the row being built at the failure, or an earlier row when the
        ' failure came before any text was built.
        Dim SQLcmd As String = ""
        ' fields and values are rebuilt for every INSERT and must stay parallel. The nth column
        ' name in fields pairs with the nth placeholder in values, and with the nth parameter
        ' added to the command.
        Dim fields As String = ""
        ' The same pair is reused for every child row written to linkedtxnret, creditmemolineret
        ' and creditmemolinegroupret. Each INSERT path resets both to an empty string before its
        ' first append, and that reset must stay ahead of the first field. Without it, the columns
        ' and placeholders of the previous row would carry into the next statement. The new
        ' command would hold only the new row's parameters, and the counts of columns,
        ' placeholders and parameters would no longer agree.
        Dim values As String = ""
        ' Declared as Object because ExecuteScalar returns Object, so the later test count > 0 is
        ' resolved at run time against the boxed number rather than checked by the compiler. The
        ' starting 0 is what sends the first memo down the insert path when the flags below skip
        ' its lookup. Only the lookup assigns it; no other line in this method changes it, so its
        ' value at any memo is the result of the most recent lookup that ran.
        Dim count As Object = 0
        '-- added for normalization --
        Dim linkACount As Long = 0
        ' These three Long totals are built in the parent loop, with one addition per memo. They
        ' are read only in the child passes, where each is the total argument of ChildRecordEvent
        ' for its own table. Long is wide enough that adding each list's Integer Count cannot
        ' overflow. None of them is reset during the call, so each total covers every memo that
        ' reached the additions across the whole list, not just one memo.
        Dim lineACount As Long = 0
        ' Only memos whose parent row was written reach the additions that build these totals, yet
        ' each child pass visits every memo in the list. For example, take three memos with 2, 4
        ' and 1 linked transactions, where the second memo's insert throws. linkACount ends at 3.
        ' The first child pass still rewrites the linked transactions of all three memos, and
        ' reports their positions against that total of 3.
        Dim lineGACount As Long = 0

        '---------------------------------------------
        '--- Populate data into master/parent TABLE
        For Each creditMemoX As CreditMemo In _creditMemoList
            ' The Try covers the whole memo: the lookup, the update or insert, and the counting of
            ' its children. Any parse or database error skips the rest of this memo only.
            Try
                ' Cancellation is checked once per memo, before any write for it. Exit Sub leaves
                ' the whole method, so no child table is written for any memo, including memos
                ' already written in this loop.
                If gCancel Then
                    ' Raised before leaving so that a handler learns of the cancel. Rows already
                    ' written for earlier memos stay in creditmemo, and their gRowsAdded or
                    ' gRowsUpdated counts stay raised. gCancel is read only here, at the start of
                    ' each memo. A cancel set while a statement is running therefore takes effect
                    ' when the next memo begins, after that statement has finished and its
                    ' progress event has been raised.
                    RaiseEvent CancelEvent()
                    ' Leaving from inside the Try goes out of the method without entering the
                    ' Catch, so a cancel is never written to the log through glog.LogEntry and
                    ' never reported through NewError. Callers learn of it only through the
                    ' CancelEvent just raised. No RecordEvent, ChildTableEvent or ChildRecordEvent
                    ' follows it in this call, and the error list built through NewError is left
                    ' exactly as the earlier memos made it.
                    Exit Sub
                End If

                ' Cleared at the start of each memo so that, if the lookup throws, the Catch does
                ' not log the statement built for the previous memo. Once a path is chosen, SQLcmd
                ' is set to that path's prefix before any value is parsed. On the update path, a
                ' later parse failure logs the SET clauses added so far. On the insert path it
                ' logs only "INSERT INTO creditmemo ( ", because fields and values are joined to
                ' SQLcmd only at the very end.
                SQLcmd = ""

                ' Raised once per memo, with the same fixed text and no TxnID, before the lookup
                ' runs. A handler sees one status message for every memo attempted, including
                ' memos that later fail. RecordEvent further down is raised only for memos whose
                ' parent row was written. A count of these status messages can therefore exceed
                ' the final progress figure, by the number of memos whose lookup, parse or write
                ' threw.
                RaiseEvent StatusEvent("Sending to database: CreditMemo")

                ' The lookup runs when user-data fields are supported, when gAppendData is empty,
                ' or when the table already has records. If none of these holds, no lookup runs
                ' and the memo goes to the insert path, unless an earlier lookup in this call left
                ' count above 0.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' TxnID is bound as a parameter rather than joined into the text, so quote
                    ' characters inside a TxnID are passed as data and do not change the
                    ' statement. Only the count is read back; the stored row is not fetched. The
                    ' update below therefore does not compare old and new values, and rewrites its
                    ' chosen columns whether or not anything changed. A memo identical to its
                    ' stored row still adds one to gRowsUpdated.
                    sql = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = @TxnID"
                    ' The lookup runs on the same oConnAccess as the writes, so it sees rows
                    ' written earlier in this call. For example, suppose the list holds the same
                    ' TxnID twice and the lookup runs for both. The first copy finds no row and is
                    ' inserted. The second copy then counts 1 and takes the update path, so its
                    ' values overwrite those of the first rather than adding a second row.
                    ' gRowsAdded and gRowsUpdated each rise by one.
                    commandAccess = New OleDbCommand(sql, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string, so the parameter always carries
                    ' a value. Such a memo matches only rows stored with an empty TxnID.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(creditMemoX.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, which for COUNT(*)
                    ' is the single count. For example, one stored row with this TxnID gives 1 and
                    ' the update path, none gives 0 and the insert path, and three duplicate rows
                    ' give 3 and the update path. An exception here, such as from a missing table
                    ' or a closed connection, is caught below and logs an empty statement. It
                    ' skips the whole memo, so neither path runs.
                    count = commandAccess.ExecuteScalar()
                End If

                ' COUNT(*) always returns exactly one row, so count holds a number once the lookup
                ' has run. The comparison is late-bound on the boxed value. Any count above 0
                ' takes the update path, including two or more stored rows with the same TxnID.
                ' The UPDATE then rewrites all of them, because its WHERE matches by TxnID alone.
                If count > 0 Then
                    ' found an existing record so do an update to refresh the db data with this latest data
                    SQLcmd = "UPDATE creditmemo Set "
                    ' A new command is built for each memo. The fields included in the SET list
                    ' depend on which values are present, so the text and parameter set differ
                    ' from memo to memo.
                    commandAccess = New OleDbCommand()
                    ' OLE DB does not bind parameters by name. Each @name in the text is filled by
                    ' position, in the order the parameters were added. So every AddWithValue
                    ' below must stay paired with, and in the same order as, the text it appends.
                    ' Moving one clause without its parameter shifts every later value into the
                    ' wrong column. Names such as @FooMemo are labels only.
                    With commandAccess
                        .Parameters.Clear()
                        ' Visual Basic's string comparison treats Nothing as equal to an empty
                        ' string. A property that is Nothing therefore takes the same branch as
                        ' one holding "" in this test and in every <> "" test below. Such a value
                        ' never reaches Convert.ToDateTime, Convert.ToDecimal, Convert.ToBoolean
                        ' or Int32.Parse, and for the always-written text fields it is sent as
                        ' DBNull. A string of spaces is not empty, though: it is passed on, and a
                        ' converter receiving it throws.
                        If creditMemoX.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A date whose day
                            ' and month order differs from the machine's settings can be misread
                            ' or throw. Text carrying a UTC offset is shifted to the machine's
                            ' local time. A throw skips the whole memo through the Catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditMemoX.TimeCreated))
                            ' As the first possible clause it is appended without a leading comma,
                            ' and every later clause carries one. The Replace after the SET list
                            ' handles the case where this clause is absent. A clause placed ahead
                            ' of this one would have to follow the same scheme. Two clauses
                            ' appended with no comma between them would run together into one
                            ' invalid assignment, and the whole update for that memo would fail at
                            ' ExecuteNonQuery.
                            SQLcmd = SQLcmd & "TimeCreated=@TimeCreated"
                        End If
                        ' Only written when present, so an empty TimeModified keeps the stored
                        ' value.
                        If creditMemoX.TimeModified <> "" Then
                            ' Every value is converted while the parameters are added, before
                            ' ExecuteNonQuery runs. A TimeModified that fails to parse therefore
                            ' ends the memo with no column of its row changed, because the UPDATE
                            ' is a single statement that is never sent. The same holds for every
                            ' parse on both parent paths. One bad field leaves the whole stored
                            ' row as it was, not just that column, and the memo's children are not
                            ' added to the totals.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditMemoX.TimeModified))
                            SQLcmd = SQLcmd & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is only written when present, unlike the reference fields
                        ' below, so an empty value keeps the stored one.
                        If creditMemoX.EditSequence <> "" Then
                            ' Sent as text exactly as received, with no parsing, so any non-empty
                            ' value is accepted. The clause is left out when the value is empty,
                            ' so a memo without an EditSequence keeps whatever the last update
                            ' that carried one stored. The value is not compared with the stored
                            ' one, so any non-empty EditSequence replaces the stored value,
                            ' whatever it was.
                            .Parameters.AddWithValue("@EditSequence", creditMemoX.EditSequence)
                            SQLcmd = SQLcmd & ",EditSequence=@EditSequence"
                        End If
                        If creditMemoX.TxnNumber <> "" Then
                            ' Int32.Parse takes digits only. Text such as "12.0" throws
                            ' FormatException, and values beyond 2,147,483,647 throw
                            ' OverflowException. Either skips the memo.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(creditMemoX.TxnNumber))
                            ' AddWithValue infers the parameter's OLE DB type from the .NET type
                            ' of the value, so this Int32 binds as an integer and the text form is
                            ' never sent. The same inference applies to the other converted
                            ' values: Convert.ToDateTime results bind as dates, Convert.ToDecimal
                            ' results as decimals and Convert.ToBoolean results as booleans.
                            ' Strings passed unchanged bind as text. Changing a conversion
                            ' therefore also changes the type the database receives for that
                            ' column.
                            SQLcmd = SQLcmd & ",TxnNumber=@TxnNumber"
                        End If
                        ' Two update rules are mixed in this statement. Text references like this
                        ' one are always written: an empty value becomes DBNull, which clears a
                        ' stale value in the stored row. Dates, numbers, booleans and a few text
                        ' fields (EditSequence, PONumber, CustSalesTaxCodeRef, ExternalGUID,
                        ' UserData) are written only when non-empty. An empty source value for
                        ' those leaves the stored value unchanged.
                        If creditMemoX.CustomerRef_ListID <> "" Then
                            ' For example, a CustomerRef_ListID of "" binds DBNull, and a value
                            ' such as "ABC" binds that text. In both cases the SET clause below is
                            ' appended. Each always-written field thus adds exactly one parameter
                            ' whatever the data holds. Only the conditional fields change how many
                            ' parameters a given update carries and where the later ones sit in
                            ' the list.
                            .Parameters.AddWithValue("@CustomerRef_ListID", creditMemoX.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is the DBNull.Value singleton, which the OLE DB
                            ' provider sends as SQL NULL. The creditmemo column therefore has to
                            ' allow NULL. Otherwise the update fails for any memo lacking this
                            ' value, and through the Catch the whole memo is skipped with none of
                            ' its columns changed. The same requirement applies to every column
                            ' that takes Convert.DBNull on this path, including all fifteen custom
                            ' fields.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' This clause is appended outside the If, so the column is set on every
                        ' update, to DBNull when the source is empty.
                        SQLcmd = SQLcmd & ",CustomerRef_ListID=@CustomerRef_ListID"
                        If creditMemoX.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", creditMemoX.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' Each reference is written as a ListID and FullName pair, but the two
                        ' halves are tested separately. A memo with a FullName and no ListID
                        ' stores the name and clears the stored ListID to NULL; the reverse clears
                        ' the name. Nothing here requires both halves to be present together or
                        ' checks that they name the same record. The stored pair is simply
                        ' whatever the memo carried, half by half.
                        If creditMemoX.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", creditMemoX.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ClassRef_ListID=@ClassRef_ListID"
                        If creditMemoX.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", creditMemoX.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ClassRef_FullName=@ClassRef_FullName"
                        If creditMemoX.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", creditMemoX.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If creditMemoX.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", creditMemoX.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        If creditMemoX.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", creditMemoX.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",TemplateRef_ListID=@TemplateRef_ListID"
                        If creditMemoX.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", creditMemoX.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' Only written when present. Unlike the text fields, an empty TxnDate
                        ' never clears the stored date.
                        If creditMemoX.TxnDate <> "" Then
                            ' Binds a DateTime, so the stored value carries whatever time of day
                            ' the parsed text had; text holding only a date parses to midnight of
                            ' that day. The same applies to DueDate and ShipDate further down and
                            ' to TimeCreated and TimeModified above. It also applies to every date
                            ' on the insert path and in the child tables, since they all go
                            ' through Convert.ToDateTime.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditMemoX.TxnDate))
                            SQLcmd = SQLcmd & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is always written, so an empty value clears it to NULL.
                        If creditMemoX.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", creditMemoX.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",RefNumber=@RefNumber"
                        ' The ten billing address parts form a block whose clauses are always in
                        ' the SET list. An address that shrinks at the source, for example from
                        ' three lines to two, has its stored third line cleared to NULL on the
                        ' next update instead of kept. After any successful update, the stored
                        ' billing parts match the memo's parts one for one, with NULL wherever the
                        ' memo had none.
                        If creditMemoX.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", creditMemoX.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Addr1=@BillAddress_Addr1"
                        If creditMemoX.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", creditMemoX.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Addr2=@BillAddress_Addr2"
                        If creditMemoX.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", creditMemoX.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Addr3=@BillAddress_Addr3"
                        If creditMemoX.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", creditMemoX.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Addr4=@BillAddress_Addr4"
                        If creditMemoX.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", creditMemoX.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Addr5=@BillAddress_Addr5"
                        ' City, State, PostalCode and Country are plain text like the address
                        ' lines. None is parsed or validated here, so a postal code keeps any
                        ' leading zeros, letters or spaces exactly as received. The same text
                        ' values on the insert path are also passed unchanged.
                        If creditMemoX.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", creditMemoX.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_City=@BillAddress_City"
                        If creditMemoX.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", creditMemoX.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_State=@BillAddress_State"
                        If creditMemoX.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", creditMemoX.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If creditMemoX.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", creditMemoX.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Country=@BillAddress_Country"
                        If creditMemoX.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", creditMemoX.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",BillAddress_Note=@BillAddress_Note"
                        ' The shipping address follows the billing address rule: all ten parts are
                        ' always in the SET list, and an empty part becomes NULL. These clauses
                        ' come in the same order as the insert path's columns, but that match is
                        ' not required. Only the order of parameters within this one statement
                        ' governs binding, so the two paths may be reordered independently as long
                        ' as each keeps its own pairs.
                        If creditMemoX.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", creditMemoX.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If creditMemoX.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", creditMemoX.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If creditMemoX.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", creditMemoX.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If creditMemoX.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", creditMemoX.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If creditMemoX.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", creditMemoX.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If creditMemoX.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", creditMemoX.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_City=@ShipAddress_City"
                        If creditMemoX.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", creditMemoX.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_State=@ShipAddress_State"
                        If creditMemoX.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", creditMemoX.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If creditMemoX.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", creditMemoX.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Country=@ShipAddress_Country"
                        If creditMemoX.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", creditMemoX.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipAddress_Note=@ShipAddress_Note"
                        ' Convert.ToBoolean on text accepts only "True" or "False", in any case
                        ' and with surrounding spaces. Text such as "1" or "yes" throws and skips
                        ' the memo.
                        If creditMemoX.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(creditMemoX.IsPending))
                            SQLcmd = SQLcmd & ",IsPending=@IsPending"
                        End If
                        ' PONumber is written only when non-empty, so unlike RefNumber an empty
                        ' value keeps the stored one.
                        If creditMemoX.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", creditMemoX.PONumber)
                            SQLcmd = SQLcmd & ",PONumber=@PONumber"
                        End If
                        ' Terms references are always written and cleared to NULL when empty.
                        If creditMemoX.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", creditMemoX.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",TermsRef_ListID=@TermsRef_ListID"
                        If creditMemoX.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", creditMemoX.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",TermsRef_FullName=@TermsRef_FullName"
                        ' DueDate follows the date rule: only written when present, parsed with
                        ' the current culture.
                        If creditMemoX.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(creditMemoX.DueDate))
                            SQLcmd = SQLcmd & ",DueDate=@DueDate"
                        End If
                        ' Cleared to NULL when empty, so a sales rep removed at the source is also
                        ' removed from the stored row on the next update. This differs from the
                        ' dates and amounts nearby, which keep their stored values when the source
                        ' has none. A single stored row can therefore mix values from the latest
                        ' update with values kept from earlier ones.
                        If creditMemoX.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", creditMemoX.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        If creditMemoX.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", creditMemoX.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        ' FOB is always written, so an empty value clears it.
                        If creditMemoX.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", creditMemoX.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",FOB=@FOB"
                        ' ShipDate is only written when present, so a ship date removed at the
                        ' source stays in the stored row.
                        If creditMemoX.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(creditMemoX.ShipDate))
                            SQLcmd = SQLcmd & ",ShipDate=@ShipDate"
                        End If
                        If creditMemoX.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", creditMemoX.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If creditMemoX.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", creditMemoX.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' Convert.ToDecimal uses the current culture and accepts group separators.
                        ' For example, "12.50" reads as 12.50 under en-US, but as 1250 under a
                        ' culture that uses "." for grouping and "," for decimals. Non-numeric
                        ' text throws and skips the memo.
                        If creditMemoX.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(creditMemoX.Subtotal))
                            SQLcmd = SQLcmd & ",Subtotal=@Subtotal"
                        End If
                        If creditMemoX.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", creditMemoX.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If creditMemoX.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", creditMemoX.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        ' Stored as the decimal given, with no scaling: "7.5" is stored as 7.5,
                        ' not 0.075.
                        If creditMemoX.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(creditMemoX.SalesTaxPercentage))
                            SQLcmd = SQLcmd & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If creditMemoX.SalesTaxTotal <> "" Then
                            ' Subtotal, SalesTaxTotal and TotalAmount are each written on their
                            ' own, and nothing here checks that Subtotal plus SalesTaxTotal equals
                            ' TotalAmount. A memo carrying only some of them updates only those
                            ' columns and leaves the rest as stored. For example, a memo with
                            ' TotalAmount 110 and no Subtotal keeps the stored Subtotal next to
                            ' the new total.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(creditMemoX.SalesTaxTotal))
                            SQLcmd = SQLcmd & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If creditMemoX.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemoX.TotalAmount))
                            SQLcmd = SQLcmd & ",TotalAmount=@TotalAmount"
                        End If
                        ' Only written when present, so an empty CreditRemaining leaves the
                        ' previous balance in place.
                        If creditMemoX.CreditRemaining <> "" Then
                            .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(creditMemoX.CreditRemaining))
                            SQLcmd = SQLcmd & ",CreditRemaining=@CreditRemaining"
                        End If
                        ' Unlike ExchangeRate below, the currency reference is always written. A
                        ' memo with an empty currency therefore clears the stored
                        ' CurrencyRef_ListID and CurrencyRef_FullName to NULL. The stored
                        ' ExchangeRate and CreditRemainingInHomeCurrency keep their earlier
                        ' values, because those two are written only when present.
                        If creditMemoX.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", creditMemoX.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If creditMemoX.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", creditMemoX.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' Same decimal parsing as Subtotal. An empty rate keeps the stored one.
                        If creditMemoX.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditMemoX.ExchangeRate))
                            SQLcmd = SQLcmd & ",ExchangeRate=@ExchangeRate"
                        End If
                        If creditMemoX.CreditRemainingInHomeCurrency <> "" Then
                            ' Parsed on its own; it is not computed here from CreditRemaining and
                            ' ExchangeRate, so the stored figure is exactly what the source
                            ' supplied. For example, a memo with CreditRemaining 100, ExchangeRate
                            ' 1.5 and CreditRemainingInHomeCurrency 149.99 stores 149.99, not 150.
                            ' A maintainer adding a derived value would have to compute it before
                            ' this point, since nothing later revisits the row.
                            .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(creditMemoX.CreditRemainingInHomeCurrency))
                            SQLcmd = SQLcmd & ",CreditRemainingInHomeCurrency=@CreditRemainingInHomeCurrency"
                        End If
                        If creditMemoX.Memo <> "" Then
                            ' The placeholder is named differently from the column. Any name works
                            ' here, since binding is by position.
                            .Parameters.AddWithValue("@FooMemo", creditMemoX.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is a reserved word in Access SQL, so the column name is bracketed.
                        SQLcmd = SQLcmd & ",[Memo]=@FooMemo"
                        If creditMemoX.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", creditMemoX.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        If creditMemoX.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", creditMemoX.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded follow the same boolean
                        ' rule as IsPending: only "True" or "False" parse, and an empty value
                        ' keeps the stored flag.
                        If creditMemoX.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(creditMemoX.IsToBePrinted))
                            SQLcmd = SQLcmd & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If creditMemoX.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(creditMemoX.IsToBeEmailed))
                            SQLcmd = SQLcmd & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If creditMemoX.IsTaxIncluded <> "" Then
                            ' The flag is stored as given and changes nothing else here. Subtotal,
                            ' SalesTaxTotal and TotalAmount above reach the row exactly as parsed,
                            ' whether tax is marked as included or not. Like the other booleans,
                            ' an empty value leaves the stored flag as it was, so the flag and the
                            ' stored amounts may come from different updates.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditMemoX.IsTaxIncluded))
                            SQLcmd = SQLcmd & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' Unlike most references, the customer tax code is only written when
                        ' present, so an empty value keeps the stored code rather than clearing
                        ' it.
                        If creditMemoX.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", creditMemoX.CustSalesTaxCodeRef_ListID)
                            SQLcmd = SQLcmd & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If creditMemoX.CustSalesTaxCodeRef_FullName <> "" Then
                            ' The two halves of this reference are tested separately and neither
                            ' is ever cleared. A memo carrying only the FullName therefore
                            ' replaces the stored name and keeps the stored ListID, and a memo
                            ' carrying only the ListID does the reverse. This is the one reference
                            ' pair on the update path that never becomes NULL through an update.
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", creditMemoX.CustSalesTaxCodeRef_FullName)
                            SQLcmd = SQLcmd & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is always written and cleared to NULL when empty.
                        If creditMemoX.Other <> "" Then
                            .Parameters.AddWithValue("@Other", creditMemoX.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",Other=@Other"
                        ' ExternalGUID is only written when present.
                        If creditMemoX.ExternalGUID <> "" Then
                            ' Passed as text with no format check, so any non-empty string is sent
                            ' as it stands, and the column's own type decides whether the database
                            ' accepts it. A rejected value fails the whole update, not just this
                            ' column, because all clauses of the memo travel in one statement.
                            .Parameters.AddWithValue("@ExternalGUID", creditMemoX.ExternalGUID)
                            SQLcmd = SQLcmd & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' All fifteen custom fields are always in the SET list, so each is cleared
                        ' to NULL when the memo has no value for it.
                        If creditMemoX.CustomField1 <> "" Then
                            ' Take a memo whose only non-empty value is TxnID. 44 always-written
                            ' clauses come before this block and these fifteen follow, so the SET
                            ' list holds 59 clauses, and with TxnID in the WHERE the command
                            ' carries 60 parameters. After the Replace, that text begins "UPDATE
                            ' creditmemo Set CustomerRef_ListID=@CustomerRef_ListID". It ends with
                            ' ",CustomField15=@CustomField15 WHERE TxnID=@TxnID".
                            .Parameters.AddWithValue("@CustomField1", creditMemoX.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField1=@CustomField1"
                        If creditMemoX.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", creditMemoX.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField2=@CustomField2"
                        If creditMemoX.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", creditMemoX.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField3=@CustomField3"
                        If creditMemoX.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", creditMemoX.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField4=@CustomField4"
                        If creditMemoX.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", creditMemoX.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField5=@CustomField5"
                        If creditMemoX.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", creditMemoX.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField6=@CustomField6"
                        If creditMemoX.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", creditMemoX.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField7=@CustomField7"
                        If creditMemoX.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", creditMemoX.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField8=@CustomField8"
                        If creditMemoX.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", creditMemoX.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField9=@CustomField9"
                        If creditMemoX.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", creditMemoX.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField10=@CustomField10"
                        If creditMemoX.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", creditMemoX.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField11=@CustomField11"
                        If creditMemoX.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", creditMemoX.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField12=@CustomField12"
                        If creditMemoX.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", creditMemoX.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField13=@CustomField13"
                        If creditMemoX.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", creditMemoX.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField14=@CustomField14"
                        If creditMemoX.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", creditMemoX.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        SQLcmd = SQLcmd & ",CustomField15=@CustomField15"
                        ' UserData is only written when non-empty, so a value already stored
                        ' survives an update where the memo carries none.
                        If creditMemoX.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", creditMemoX.UserData)
                            SQLcmd = SQLcmd & ",UserData=@UserData"
                        End If

                        ' Without TimeCreated the SET list would start with a comma.
                        SQLcmd = SQLcmd.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")
                        ' Added last so its position matches the placeholder in the WHERE clause,
                        ' which comes after every SET clause.
                        If creditMemoX.TxnID <> "" Then
                            ' TxnID is never part of the SET list, so an update cannot change a
                            ' stored row's key; it only selects which rows are rewritten. When
                            ' TxnID is non-empty, this is the same value the COUNT lookup searched
                            ' for. The rows that sent this memo down the update path are therefore
                            ' the rows this WHERE clause matches.
                            .Parameters.AddWithValue("@TxnID", creditMemoX.TxnID)
                            SQLcmd = SQLcmd & " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is shared and must already be open. This method only runs
                        ' commands on it.
                        .Connection = oConnAccess
                        ' Text is also the default CommandType. Setting it states that CommandText
                        ' is a SQL statement rather than a stored procedure or table name, which
                        ' the placeholders and SET list assume.
                        .CommandType = CommandType.Text
                        ' Assigned once, after every clause is appended. Strings are immutable, so
                        ' later changes to SQLcmd would not reach this command. The text must
                        ' therefore be complete before this line, which is why the Replace and the
                        ' WHERE clause come first. The Catch still sees the same text through
                        ' SQLcmd if execution fails.
                        .CommandText = SQLcmd
                    End With
                    ' The number of rows affected is not read, so the update counts as done even
                    ' when no row matched.
                    commandAccess.ExecuteNonQuery()
                    ' Disposing the command releases it but does not close oConnAccess, so the
                    ' next memo reuses the same open connection. The field commandAccess keeps
                    ' pointing at the disposed command until the next memo assigns a new one, so
                    ' no code may run it again in between.
                    commandAccess.Dispose()

                    ' Counted once per memo, whatever the number of rows the statement touched.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1

                Else
                    ' Both lists are cleared for every insert; otherwise columns from an earlier
                    ' statement would carry into this one.
                    fields = ""
                    values = ""
                    ' In the INSERT, only TxnID is appended without a leading comma. The column
                    ' and value lists are well-formed only when TxnID is non-empty, so TxnID must
                    ' stay the first field added.
                    SQLcmd = "INSERT INTO creditmemo ( "
                    ' A new command replaces the one held in commandAccess for the lookup. The
                    ' connection is assigned only at the end of the With block, so building the
                    ' INSERT touches no database state. A parse failure while the parameters are
                    ' added leaves creditmemo unchanged. In that case the memo counts as neither
                    ' added nor updated.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only field without a leading comma, so it must stay the
                        ' first field added here.
                        If creditMemoX.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", creditMemoX.TxnID)
                            ' For example, a memo with TxnID and TimeCreated set gives fields
                            ' "TxnID,TimeCreated" and values "@TxnID,@TimeCreated". The
                            ' custom-field block then appends ",CustomField1" to ",CustomField15"
                            ' to fields and the matching placeholders to values, in the same order
                            ' as their parameters.
                            fields = fields & "TxnID"
                            values = values & "@TxnID"
                        End If
                        If creditMemoX.TimeCreated <> "" Then
                            ' Unlike the update path, TimeCreated here has a leading comma,
                            ' because TxnID takes the first place in both lists. A field moved
                            ' ahead of TxnID would therefore need to drop its own comma and give
                            ' one to TxnID, in fields and values alike. Otherwise the column list
                            ' would open with a comma or join two names into one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditMemoX.TimeCreated))
                            fields = fields & ",TimeCreated"
                            values = values & ",@TimeCreated"
                        End If
                        If creditMemoX.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditMemoX.TimeModified))
                            fields = fields & ",TimeModified"
                            values = values & ",@TimeModified"
                        End If
                        If creditMemoX.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", creditMemoX.EditSequence)
                            fields = fields & ",EditSequence"
                            values = values & ",@EditSequence"
                        End If
                        If creditMemoX.TxnNumber <> "" Then
                            ' An OverflowException or FormatException here ends the memo before
                            ' the INSERT runs. The memo gets no row at all, gRowsAdded is not
                            ' raised, and its linked transactions, lines and groups are not added
                            ' to the three totals. Its children are still written later if it has
                            ' any, because each child pass visits every memo in the list
                            ' regardless of its parent's outcome.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(creditMemoX.TxnNumber))
                            fields = fields & ",TxnNumber"
                            values = values & ",@TxnNumber"
                        End If
                        ' In the INSERT, an empty reference is left out of the column list rather
                        ' than bound to DBNull. That column then takes the table's default.
                        If creditMemoX.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", creditMemoX.CustomerRef_ListID)
                            fields = fields & ",CustomerRef_ListID"
                            values = values & ",@CustomerRef_ListID"
                        End If
                        If creditMemoX.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", creditMemoX.CustomerRef_FullName)
                            fields = fields & ",CustomerRef_FullName"
                            values = values & ",@CustomerRef_FullName"
                        End If
                        If creditMemoX.ClassRef_ListID <> "" Then
                            ' As in the update, the two halves of a reference are tested
                            ' separately. A memo with only ClassRef_FullName inserts the name and
                            ' leaves ClassRef_ListID out, so that column takes its default. On the
                            ' update path, the missing half is instead set to NULL. The two paths
                            ' can therefore store different values for the same memo data.
                            .Parameters.AddWithValue("@ClassRef_ListID", creditMemoX.ClassRef_ListID)
                            fields = fields & ",ClassRef_ListID"
                            values = values & ",@ClassRef_ListID"
                        End If
                        If creditMemoX.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", creditMemoX.ClassRef_FullName)
                            fields = fields & ",ClassRef_FullName"
                            values = values & ",@ClassRef_FullName"
                        End If
                        If creditMemoX.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", creditMemoX.ARAccountRef_ListID)
                            fields = fields & ",ARAccountRef_ListID"
                            values = values & ",@ARAccountRef_ListID"
                        End If
                        If creditMemoX.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", creditMemoX.ARAccountRef_FullName)
                            fields = fields & ",ARAccountRef_FullName"
                            values = values & ",@ARAccountRef_FullName"
                        End If
                        If creditMemoX.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", creditMemoX.TemplateRef_ListID)
                            fields = fields & ",TemplateRef_ListID"
                            values = values & ",@TemplateRef_ListID"
                        End If
                        If creditMemoX.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", creditMemoX.TemplateRef_FullName)
                            fields = fields & ",TemplateRef_FullName"
                            values = values & ",@TemplateRef_FullName"
                        End If
                        ' Dates, numbers and booleans in the INSERT use the same parsing as in the
                        ' update. Any parse failure skips the memo before anything is written.
                        If creditMemoX.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditMemoX.TxnDate))
                            fields = fields & ",TxnDate"
                            values = values & ",@TxnDate"
                        End If
                        ' Left out when empty, while the update path binds DBNull for the same
                        ' case. A new row therefore gets the column's default, which is NULL only
                        ' when the table defines no other default. An existing row with an empty
                        ' RefNumber is cleared to NULL instead.
                        If creditMemoX.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", creditMemoX.RefNumber)
                            fields = fields & ",RefNumber"
                            values = values & ",@RefNumber"
                        End If
                        ' Each address part is optional here. A memo with Addr1 and Addr3 but no
                        ' Addr2 names only the first and third columns, so Addr2 takes its
                        ' default. The update path would set Addr2 to NULL for the same memo. The
                        ' other address parts follow the same rule on both paths.
                        If creditMemoX.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", creditMemoX.BillAddress_Addr1)
                            fields = fields & ",BillAddress_Addr1"
                            values = values & ",@BillAddress_Addr1"
                        End If
                        If creditMemoX.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", creditMemoX.BillAddress_Addr2)
                            fields = fields & ",BillAddress_Addr2"
                            values = values & ",@BillAddress_Addr2"
                        End If
                        If creditMemoX.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", creditMemoX.BillAddress_Addr3)
                            fields = fields & ",BillAddress_Addr3"
                            values = values & ",@BillAddress_Addr3"
                        End If
                        If creditMemoX.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", creditMemoX.BillAddress_Addr4)
                            fields = fields & ",BillAddress_Addr4"
                            values = values & ",@BillAddress_Addr4"
                        End If
                        If creditMemoX.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", creditMemoX.BillAddress_Addr5)
                            fields = fields & ",BillAddress_Addr5"
                            values = values & ",@BillAddress_Addr5"
                        End If
                        If creditMemoX.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", creditMemoX.BillAddress_City)
                            fields = fields & ",BillAddress_City"
                            values = values & ",@BillAddress_City"
                        End If
                        If creditMemoX.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", creditMemoX.BillAddress_State)
                            fields = fields & ",BillAddress_State"
                            values = values & ",@BillAddress_State"
                        End If
                        If creditMemoX.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", creditMemoX.BillAddress_PostalCode)
                            fields = fields & ",BillAddress_PostalCode"
                            values = values & ",@BillAddress_PostalCode"
                        End If
                        If creditMemoX.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", creditMemoX.BillAddress_Country)
                            fields = fields & ",BillAddress_Country"
                            values = values & ",@BillAddress_Country"
                        End If
                        If creditMemoX.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", creditMemoX.BillAddress_Note)
                            fields = fields & ",BillAddress_Note"
                            values = values & ",@BillAddress_Note"
                        End If
                        If creditMemoX.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", creditMemoX.ShipAddress_Addr1)
                            fields = fields & ",ShipAddress_Addr1"
                            values = values & ",@ShipAddress_Addr1"
                        End If
                        If creditMemoX.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", creditMemoX.ShipAddress_Addr2)
                            fields = fields & ",ShipAddress_Addr2"
                            values = values & ",@ShipAddress_Addr2"
                        End If
                        If creditMemoX.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", creditMemoX.ShipAddress_Addr3)
                            fields = fields & ",ShipAddress_Addr3"
                            values = values & ",@ShipAddress_Addr3"
                        End If
                        If creditMemoX.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", creditMemoX.ShipAddress_Addr4)
                            fields = fields & ",ShipAddress_Addr4"
                            values = values & ",@ShipAddress_Addr4"
                        End If
                        If creditMemoX.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", creditMemoX.ShipAddress_Addr5)
                            fields = fields & ",ShipAddress_Addr5"
                            values = values & ",@ShipAddress_Addr5"
                        End If
                        If creditMemoX.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", creditMemoX.ShipAddress_City)
                            fields = fields & ",ShipAddress_City"
                            values = values & ",@ShipAddress_City"
                        End If
                        If creditMemoX.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", creditMemoX.ShipAddress_State)
                            fields = fields & ",ShipAddress_State"
                            values = values & ",@ShipAddress_State"
                        End If
                        If creditMemoX.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", creditMemoX.ShipAddress_PostalCode)
                            fields = fields & ",ShipAddress_PostalCode"
                            values = values & ",@ShipAddress_PostalCode"
                        End If
                        If creditMemoX.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", creditMemoX.ShipAddress_Country)
                            fields = fields & ",ShipAddress_Country"
                            values = values & ",@ShipAddress_Country"
                        End If
                        If creditMemoX.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", creditMemoX.ShipAddress_Note)
                            fields = fields & ",ShipAddress_Note"
                            values = values & ",@ShipAddress_Note"
                        End If
                        If creditMemoX.IsPending <> "" Then
                            ' Same Boolean parse as the update path: text such as "TRUE" or "
                            ' false " parses, while "1" throws. Because the exception comes before
                            ' the INSERT runs, the memo then gets no row at all, and the failure
                            ' is logged with only the statement prefix in SQLcmd.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(creditMemoX.IsPending))
                            fields = fields & ",IsPending"
                            values = values & ",@IsPending"
                        End If
                        If creditMemoX.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", creditMemoX.PONumber)
                            fields = fields & ",PONumber"
                            values = values & ",@PONumber"
                        End If
                        If creditMemoX.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", creditMemoX.TermsRef_ListID)
                            fields = fields & ",TermsRef_ListID"
                            values = values & ",@TermsRef_ListID"
                        End If
                        If creditMemoX.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", creditMemoX.TermsRef_FullName)
                            fields = fields & ",TermsRef_FullName"
                            values = values & ",@TermsRef_FullName"
                        End If
                        If creditMemoX.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(creditMemoX.DueDate))
                            fields = fields & ",DueDate"
                            values = values & ",@DueDate"
                        End If
                        If creditMemoX.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", creditMemoX.SalesRepRef_ListID)
                            fields = fields & ",SalesRepRef_ListID"
                            values = values & ",@SalesRepRef_ListID"
                        End If
                        If creditMemoX.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", creditMemoX.SalesRepRef_FullName)
                            fields = fields & ",SalesRepRef_FullName"
                            values = values & ",@SalesRepRef_FullName"
                        End If
                        If creditMemoX.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", creditMemoX.FOB)
                            fields = fields & ",FOB"
                            values = values & ",@FOB"
                        End If
                        If creditMemoX.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(creditMemoX.ShipDate))
                            fields = fields & ",ShipDate"
                            values = values & ",@ShipDate"
                        End If
                        If creditMemoX.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", creditMemoX.ShipMethodRef_ListID)
                            fields = fields & ",ShipMethodRef_ListID"
                            values = values & ",@ShipMethodRef_ListID"
                        End If
                        If creditMemoX.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", creditMemoX.ShipMethodRef_FullName)
                            fields = fields & ",ShipMethodRef_FullName"
                            values = values & ",@ShipMethodRef_FullName"
                        End If
                        If creditMemoX.Subtotal <> "" Then
                            ' Convert.ToDecimal accepts a leading minus sign and surrounding
                            ' spaces. Under a culture that uses "." for decimals, " -25.00 " is
                            ' stored as -25.00. Nothing here checks the sign or range of any
                            ' amount, so negative subtotals, totals and balances are stored as
                            ' given on both paths.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(creditMemoX.Subtotal))
                            fields = fields & ",Subtotal"
                            values = values & ",@Subtotal"
                        End If
                        If creditMemoX.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", creditMemoX.ItemSalesTaxRef_ListID)
                            fields = fields & ",ItemSalesTaxRef_ListID"
                            values = values & ",@ItemSalesTaxRef_ListID"
                        End If
                        If creditMemoX.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", creditMemoX.ItemSalesTaxRef_FullName)
                            fields = fields & ",ItemSalesTaxRef_FullName"
                            values = values & ",@ItemSalesTaxRef_FullName"
                        End If
                        If creditMemoX.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(creditMemoX.SalesTaxPercentage))
                            fields = fields & ",SalesTaxPercentage"
                            values = values & ",@SalesTaxPercentage"
                        End If
                        If creditMemoX.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(creditMemoX.SalesTaxTotal))
                            fields = fields & ",SalesTaxTotal"
                            values = values & ",@SalesTaxTotal"
                        End If
                        If creditMemoX.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemoX.TotalAmount))
                            fields = fields & ",TotalAmount"
                            values = values & ",@TotalAmount"
                        End If
                        If creditMemoX.CreditRemaining <> "" Then
                            .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(creditMemoX.CreditRemaining))
                            fields = fields & ",CreditRemaining"
                            values = values & ",@CreditRemaining"
                        End If
                        If creditMemoX.CurrencyRef_ListID <> "" Then
                            ' In a new row, the currency reference and ExchangeRate are both
                            ' optional and each is tested on its own. A memo may therefore insert
                            ' a rate without a currency, or a currency without a rate. Nothing
                            ' here pairs them or derives one from the other.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", creditMemoX.CurrencyRef_ListID)
                            fields = fields & ",CurrencyRef_ListID"
                            values = values & ",@CurrencyRef_ListID"
                        End If
                        If creditMemoX.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", creditMemoX.CurrencyRef_FullName)
                            fields = fields & ",CurrencyRef_FullName"
                            values = values & ",@CurrencyRef_FullName"
                        End If
                        If creditMemoX.ExchangeRate <> "" Then
                            ' A Decimal holds 28 to 29 significant digits, so a rate such as
                            ' "1.23456789" reaches the provider without rounding. Any rounding or
                            ' truncation comes from the column's own type, not from this code.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditMemoX.ExchangeRate))
                            fields = fields & ",ExchangeRate"
                            values = values & ",@ExchangeRate"
                        End If
                        If creditMemoX.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(creditMemoX.CreditRemainingInHomeCurrency))
                            fields = fields & ",CreditRemainingInHomeCurrency"
                            values = values & ",@CreditRemainingInHomeCurrency"
                        End If
                        ' Bracketed for the same reason as in the update: Memo is a reserved word
                        ' in Access SQL.
                        If creditMemoX.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", creditMemoX.Memo)
                            fields = fields & ",[Memo]"
                            values = values & ",@FooMemo"
                        End If
                        If creditMemoX.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", creditMemoX.CustomerMsgRef_ListID)
                            fields = fields & ",CustomerMsgRef_ListID"
                            values = values & ",@CustomerMsgRef_ListID"
                        End If
                        If creditMemoX.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", creditMemoX.CustomerMsgRef_FullName)
                            fields = fields & ",CustomerMsgRef_FullName"
                            values = values & ",@CustomerMsgRef_FullName"
                        End If
                        If creditMemoX.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(creditMemoX.IsToBePrinted))
                            fields = fields & ",IsToBePrinted"
                            values = values & ",@IsToBePrinted"
                        End If
                        If creditMemoX.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(creditMemoX.IsToBeEmailed))
                            fields = fields & ",IsToBeEmailed"
                            values = values & ",@IsToBeEmailed"
                        End If
                        If creditMemoX.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditMemoX.IsTaxIncluded))
                            fields = fields & ",IsTaxIncluded"
                            values = values & ",@IsTaxIncluded"
                        End If
                        If creditMemoX.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", creditMemoX.CustSalesTaxCodeRef_ListID)
                            fields = fields & ",CustSalesTaxCodeRef_ListID"
                            values = values & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If creditMemoX.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", creditMemoX.CustSalesTaxCodeRef_FullName)
                            fields = fields & ",CustSalesTaxCodeRef_FullName"
                            values = values & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If creditMemoX.Other <> "" Then
                            .Parameters.AddWithValue("@Other", creditMemoX.Other)
                            fields = fields & ",Other"
                            values = values & ",@Other"
                        End If
                        If creditMemoX.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", creditMemoX.ExternalGUID)
                            fields = fields & ",ExternalGUID"
                            values = values & ",@ExternalGUID"
                        End If
                        ' CustomField1 to CustomField15 are named in every insert, as NULL when
                        ' empty. All fifteen columns must exist in creditmemo even when unused, or
                        ' every insert fails.
                        If creditMemoX.CustomField1 <> "" Then
                            ' Each custom field adds one column and one parameter whether or not
                            ' it holds data, so every creditmemo insert carries at least fifteen
                            ' parameters. A memo with only TxnID set therefore gives sixteen:
                            ' @TxnID followed by @CustomField1 to @CustomField15, in that order.
                            .Parameters.AddWithValue("@CustomField1", creditMemoX.CustomField1)
                        Else     ' force the insert of this empty customfield before adding the data from the next fields. Just so this FO will show up at the end of the INSERT statement fields list when other FOs might be missing data(and not show up at the end of a plain IF coded list.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' Appended after the If and Else, so the column name and placeholder are
                        ' added once in either branch. If these two lines moved into one branch,
                        ' the other branch would add a parameter with no placeholder for it. The
                        ' lists would then be shorter than the parameter collection, and every
                        ' later value would bind one position off.
                        fields = fields & ",CustomField1"
                        values = values & ",@CustomField1"
                        If creditMemoX.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", creditMemoX.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField2"
                        values = values & ",@CustomField2"
                        If creditMemoX.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", creditMemoX.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField3"
                        values = values & ",@CustomField3"
                        If creditMemoX.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", creditMemoX.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField4"
                        values = values & ",@CustomField4"
                        If creditMemoX.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", creditMemoX.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField5"
                        values = values & ",@CustomField5"
                        If creditMemoX.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", creditMemoX.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField6"
                        values = values & ",@CustomField6"
                        If creditMemoX.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", creditMemoX.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField7"
                        values = values & ",@CustomField7"
                        If creditMemoX.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", creditMemoX.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField8"
                        values = values & ",@CustomField8"
                        If creditMemoX.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", creditMemoX.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField9"
                        values = values & ",@CustomField9"
                        If creditMemoX.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", creditMemoX.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField10"
                        values = values & ",@CustomField10"
                        If creditMemoX.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", creditMemoX.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField11"
                        values = values & ",@CustomField11"
                        If creditMemoX.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", creditMemoX.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField12"
                        values = values & ",@CustomField12"
                        If creditMemoX.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", creditMemoX.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField13"
                        values = values & ",@CustomField13"
                        If creditMemoX.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", creditMemoX.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField14"
                        values = values & ",@CustomField14"
                        If creditMemoX.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", creditMemoX.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        fields = fields & ",CustomField15"
                        values = values & ",@CustomField15"
                        ' UserData is only named when present. It comes after the custom fields,
                        ' so it is the last column when included.
                        If creditMemoX.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", creditMemoX.UserData)
                            fields = fields & ",UserData"
                            values = values & ",@UserData"
                        End If
                        ' For example, a memo with only TxnID and TxnDate gives "INSERT INTO
                        ' creditmemo ( TxnID,TxnDate,CustomField1,…,CustomField15 ) VALUES (
                        ' @TxnID,@TxnDate,@CustomField1,…,@CustomField15 )", with seventeen
                        ' parameters added in that order.
                        SQLcmd = SQLcmd & fields & " ) VALUES ( " & values & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmd
                    End With
                    ' If this throws, gRowsAdded is not raised and the children of this memo are
                    ' not added to the totals.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted once per inserted memo, after the INSERT succeeded. gRowsAdded and
                    ' gRowsUpdated are only incremented in this method, never reset. The progress
                    ' figure raised below therefore includes any counts they already held when the
                    ' call began.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
                ' Progress uses the global added and updated counts against gtotalRecord. A memo
                ' that threw is not counted, so the first number can stay below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' Reached only after the parent row was written. For example, three memos with 2,
                ' 0 and 3 linked transactions give linkACount = 5.
                linkACount = linkACount + creditMemoX.linkedTxnList.Count
                ' For example, a memo with four top-level lines and one group holding three lines
                ' adds 4 to lineACount and 1 to lineGACount. The three grouped lines are in
                ' neither total, although the group pass writes them to creditmemolineret.
                lineACount = lineACount + creditMemoX.creditMemoLineRetList.Count
                lineGACount = lineGACount + creditMemoX.creditMemoLineGroupRetList.Count
            Catch ex As Exception
                'log the error and keep going
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & creditMemoX.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                ' The log records the SQL text with its placeholder names, not the parameter
                ' values. If the lookup threw, SQLcmd is still empty.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        '---------------------------------------------------
        '--------- children tables population --------------
        If gSupportSubTablesPopulate Then
            '-- DELETE linkedTxnList
            ' We are going to delete then re-insert all children records in the subtable for the parent record being processed(that we just re-populated).
            ' This will ensure the subtable child is refreshed with the QB data. Otherwise we only delete a non-existing child but do not re-insert new child. 
            '  lets populate the children tables
            For Each creditMemoX As CreditMemo In _creditMemoList
                ' Children are written in three separate passes over the whole list: all linked
                ' transactions, then all lines, then all line groups. Each pass covers every memo
                ' in the list, including memos whose parent row failed above. A memo with no items
                ' of a given kind is skipped for that pass. Its rows already stored in that table
                ' are then neither deleted nor replaced.
                If creditMemoX.linkedTxnList.Count > 0 Then
                    Try
                        ' Checked before each memo's delete, so a cancel never leaves a memo's
                        ' linked transactions deleted but not reinserted. It does leave the later
                        ' passes unwritten for every memo.
                        If gCancel Then
                            ' A cancel here leaves every parent row from the first loop in place.
                            ' Memos earlier in this pass already have their linked transactions
                            ' rewritten. This memo and the later ones keep their old rows in
                            ' linkedtxnret, and no memo's lines or groups are rewritten, since the
                            ' two later passes never start.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Old child rows are deleted first and the new ones are inserted one
                        ' statement at a time, with no transaction. If an insert throws part way
                        ' through, this memo's linked transactions stay partly rewritten: the old
                        ' rows are gone and only the rows inserted before the failure remain. If
                        ' the delete itself throws, nothing is inserted for this memo.
                        DeleteChildRecordFromDB("linkedtxnret", creditMemoX.TxnID)
                        ' Raised after the delete and before any insert, naming the kind of child
                        ' rows that follow. The matching ChildTableEvent("") is raised only after
                        ' this memo's last linked transaction is written. After a failure, a
                        ' handler therefore gets no closing event for this memo, only the next
                        ' memo's opening one.
                        RaiseEvent ChildTableEvent("LinkedTxn")

                        ' Sent once per memo that has linked transactions, not once per row; memos
                        ' with none send nothing in this pass. Like the parent status text, it
                        ' carries no TxnID, so ChildRecordEvent is the only per-row signal.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' recX restarts at 1 for each memo, while the total passed with it is the
                        ' sum over all memos.
                        Dim recX As Long = 0
                        ' Rows are inserted in list order, which is also the order recX counts.
                        ' SeqNum, when written, comes from each item and not from recX. The stored
                        ' sequence numbers are therefore whatever the items carry, and the insert
                        ' order is not recorded in any column by this code.
                        For Each linkedTxnX As LinkedTxn In creditMemoX.linkedTxnList
                            recX = recX + 1
                            ' For example, take two memos with 2 and 3 linked transactions, both
                            ' parent rows written, so linkACount = 5. The events carry (1,5) and
                            ' (2,5) for the first memo, then (1,5), (2,5) and (3,5) for the
                            ' second. The first argument never exceeds the memo's own count.
                            RaiseEvent ChildRecordEvent(recX, linkACount)

                            ' Reset per row, so each INSERT names only the columns present on this
                            ' linked transaction.
                            fields = ""
                            values = ""
                            ' From here on, SQLcmd holds child statement text. Any later failure
                            ' in this pass, including one raised by the next memo's delete before
                            ' its first insert is built, is logged with the last child statement
                            ' built rather than with the parent's UPDATE or INSERT.
                            SQLcmd = "INSERT INTO linkedtxnret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' This TxnID comes from the linked transaction, not from
                                ' creditMemoX. As the only field without a leading comma, it must
                                ' be present for the statement to be well-formed.
                                If linkedTxnX.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", linkedTxnX.TxnID)
                                    fields = fields & "TxnID"
                                    values = values & "@TxnID"
                                End If
                                If linkedTxnX.TxnType <> "" Then
                                    ' TxnType, RefNumber and LinkType are passed as text without
                                    ' checks. Only TxnDate and Amount are parsed in this row. They
                                    ' are the only fields here whose content can throw before the
                                    ' INSERT runs, and a throw from either ends this memo's linked
                                    ' rows at that point.
                                    .Parameters.AddWithValue("@TxnType", linkedTxnX.TxnType)
                                    fields = fields & ",TxnType"
                                    values = values & ",@TxnType"
                                End If
                                If linkedTxnX.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxnX.TxnDate))
                                    fields = fields & ",TxnDate"
                                    values = values & ",@TxnDate"
                                End If
                                If linkedTxnX.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", linkedTxnX.RefNumber)
                                    fields = fields & ",RefNumber"
                                    values = values & ",@RefNumber"
                                End If
                                If linkedTxnX.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", linkedTxnX.LinkType)
                                    fields = fields & ",LinkType"
                                    values = values & ",@LinkType"
                                End If
                                ' Decimal parsing with the current culture. A failure ends this
                                ' memo's pass after its old rows were deleted.
                                If linkedTxnX.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxnX.Amount))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                ' Left out when empty, so the column takes its default.
                                If linkedTxnX.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the linked transaction as it
                                    ' stands; this loop does not fill it from creditMemoX.TxnID.
                                    ' The connection between a linkedtxnret row and its memo
                                    ' therefore rests on the value the item already carries when
                                    ' it reaches this method.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxnX.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Any other value is sent as
                                ' text.
                                If linkedTxnX.SeqNum <> -1 Then
                                    ' ToString turns the number into a string parameter, so the
                                    ' database converts it to the column's type. For example,
                                    ' SeqNum 0 is sent as "0", while -1 never reaches this line.
                                    .Parameters.AddWithValue("@SeqNum", linkedTxnX.SeqNum.ToString())
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                ' For example, a linked transaction with TxnID, TxnType and Amount
                                ' set, no PARENT_IDKEY and SeqNum 2 gives "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,Amount,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@Amount,@SeqNum )". Its four parameters are
                                ' added in that order.
                                SQLcmd = SQLcmd & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' Each row is its own statement; rows inserted before a failure stay.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        ' Reached only after every linked transaction of this memo is written; a
                        ' failure jumps to the Catch and skips it. The empty name therefore marks
                        ' a memo completed in this pass.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        'log the error and keep going
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & creditMemoX.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                        ' Only this memo's linked transactions are affected; the pass continues
                        ' with the next memo.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            '-- DELETE creditMemoLineRetList
            ' We are going to delete then re-insert all children records in the subtable for the parent record being processed(that we just re-populated).
            ' This will ensure the subtable child is refreshed with the QB data. Otherwise we only delete a non-existing child but do not re-insert new child. 
            '  lets populate the children tables
            For Each creditMemoX As CreditMemo In _creditMemoList
                ' Only top-level lines are written here. Lines inside groups are written by the
                ' group pass below, which also writes to creditmemolineret.
                If creditMemoX.creditMemoLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' The linked-transaction pass has finished for every memo by now. A
                            ' cancel here leaves linkedtxnret rewritten for all of them,
                            ' creditmemolineret rewritten only for the memos before this one, and
                            ' creditmemolinegroupret not rewritten for any memo.
                            Exit Sub
                        End If

                        ' Clears this memo's stored line rows before reinserting them. A memo with
                        ' no top-level lines skips this, so its old lines stay.
                        DeleteChildRecordFromDB("creditmemolineret", creditMemoX.TxnID)
                        ' Names the kind of rows that follow. Its closing ChildTableEvent("")
                        ' comes only after this memo's last top-level line is written, so a failed
                        ' memo leaves the name open until the next memo's event.
                        RaiseEvent ChildTableEvent("CreditMemoLineRet")

                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")
                        Dim recX As Long = 0
                        For Each creditMemoLineRetX As CreditMemoLineRet In creditMemoX.creditMemoLineRetList
                            recX = recX + 1
                            ' lineACount counts only top-level lines; lines inside groups are not
                            ' included in this total.
                            RaiseEvent ChildRecordEvent(recX, lineACount)

                            fields = ""
                            values = ""
                            SQLcmd = "INSERT INTO creditmemolineret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the only field without a leading comma, so it must
                                ' be present for the statement to be well-formed.
                                If creditMemoLineRetX.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", creditMemoLineRetX.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If creditMemoLineRetX.ItemRef_ListID <> "" Then
                                    ' The item reference halves are tested separately, as on the
                                    ' parent row. In this insert, though, an empty half is left
                                    ' out and takes the column's default rather than being bound
                                    ' as NULL.
                                    .Parameters.AddWithValue("@ItemRef_ListID", creditMemoLineRetX.ItemRef_ListID)
                                    fields = fields & ",ItemRef_ListID"
                                    values = values & ",@ItemRef_ListID"
                                End If
                                If creditMemoLineRetX.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", creditMemoLineRetX.ItemRef_FullName)
                                    fields = fields & ",ItemRef_FullName"
                                    values = values & ",@ItemRef_FullName"
                                End If
                                ' Desc is a reserved word in SQL, so the column is bracketed and
                                ' the placeholder is named differently.
                                If creditMemoLineRetX.Desc <> "" Then
                                    ' As with @FooMemo, the placeholder's name has no effect on
                                    ' binding; only its position among the parameters added
                                    ' matters. Moving this block would need its column,
                                    ' placeholder and AddWithValue moved together.
                                    .Parameters.AddWithValue("@FooDesc", creditMemoLineRetX.Desc)
                                    fields = fields & ",[Desc]"
                                    values = values & ",@FooDesc"
                                End If
                                ' Quantity, Rate, RatePercent, Amount and TaxAmount are parsed as
                                ' decimals with the current culture. A failure stops the remaining
                                ' lines of this memo after its old lines were deleted.
                                If creditMemoLineRetX.Quantity <> "" Then
                                    ' Under a culture that uses "." for decimals, a quantity of
                                    ' "2.5" is stored as 2.5 and "-1" as -1. The sign is not
                                    ' checked, and Quantity is stored as given rather than derived
                                    ' from Amount or Rate.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(creditMemoLineRetX.Quantity))
                                    fields = fields & ",Quantity"
                                    values = values & ",@Quantity"
                                End If
                                If creditMemoLineRetX.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", creditMemoLineRetX.UnitOfMeasure)
                                    fields = fields & ",UnitOfMeasure"
                                    values = values & ",@UnitOfMeasure"
                                End If
                                If creditMemoLineRetX.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit-of-measure set reference and UnitOfMeasure
                                    ' above are written independently, and neither is checked
                                    ' against the other. A line may therefore store a unit without
                                    ' a set, or a set without a unit.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", creditMemoLineRetX.OverrideUOMSetRef_ListID)
                                    fields = fields & ",OverrideUOMSetRef_ListID"
                                    values = values & ",@OverrideUOMSetRef_ListID"
                                End If
                                If creditMemoLineRetX.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", creditMemoLineRetX.OverrideUOMSetRef_FullName)
                                    fields = fields & ",OverrideUOMSetRef_FullName"
                                    values = values & ",@OverrideUOMSetRef_FullName"
                                End If
                                If creditMemoLineRetX.Rate <> "" Then
                                    ' Rate and RatePercent are separate columns, each written only
                                    ' when present. A line may carry both, one or neither, and
                                    ' neither is derived from the other or from Amount in this
                                    ' method.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(creditMemoLineRetX.Rate))
                                    fields = fields & ",Rate"
                                    values = values & ",@Rate"
                                End If
                                If creditMemoLineRetX.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(creditMemoLineRetX.RatePercent))
                                    fields = fields & ",RatePercent"
                                    values = values & ",@RatePercent"
                                End If
                                If creditMemoLineRetX.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", creditMemoLineRetX.ClassRef_ListID)
                                    fields = fields & ",ClassRef_ListID"
                                    values = values & ",@ClassRef_ListID"
                                End If
                                If creditMemoLineRetX.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", creditMemoLineRetX.ClassRef_FullName)
                                    fields = fields & ",ClassRef_FullName"
                                    values = values & ",@ClassRef_FullName"
                                End If
                                If creditMemoLineRetX.Amount <> "" Then
                                    ' Amount is stored as given, not recomputed from Quantity and
                                    ' Rate. For example, Quantity 2, Rate 10 and Amount 19 stores
                                    ' 19 in Amount.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(creditMemoLineRetX.Amount))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                If creditMemoLineRetX.TaxAmount <> "" Then
                                    ' TaxAmount is stored as given. It is not derived from
                                    ' IsTaxable, the sales tax code or Amount on this line; each
                                    ' of these columns is written only from its own field.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(creditMemoLineRetX.TaxAmount))
                                    fields = fields & ",TaxAmount"
                                    values = values & ",@TaxAmount"
                                End If
                                If creditMemoLineRetX.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", creditMemoLineRetX.InvSiteRef_ListID)
                                    fields = fields & ",InvSiteRef_ListID"
                                    values = values & ",@InvSiteRef_ListID"
                                End If
                                If creditMemoLineRetX.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", creditMemoLineRetX.InvSiteRef_FullName)
                                    fields = fields & ",InvSiteRef_FullName"
                                    values = values & ",@InvSiteRef_FullName"
                                End If
                                If creditMemoLineRetX.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", creditMemoLineRetX.InvSiteLocRef_ListID)
                                    fields = fields & ",InvSiteLocRef_ListID"
                                    values = values & ",@InvSiteLocRef_ListID"
                                End If
                                If creditMemoLineRetX.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", creditMemoLineRetX.InvSiteLocRef_FullName)
                                    fields = fields & ",InvSiteLocRef_FullName"
                                    values = values & ",@InvSiteLocRef_FullName"
                                End If
                                If creditMemoLineRetX.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are separate optional text
                                    ' columns. A line may carry either, both or neither, and each
                                    ' is left out of the INSERT when empty.
                                    .Parameters.AddWithValue("@SerialNumber", creditMemoLineRetX.SerialNumber)
                                    fields = fields & ",SerialNumber"
                                    values = values & ",@SerialNumber"
                                End If
                                If creditMemoLineRetX.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", creditMemoLineRetX.LotNumber)
                                    fields = fields & ",LotNumber"
                                    values = values & ",@LotNumber"
                                End If
                                If creditMemoLineRetX.ServiceDate <> "" Then
                                    ' Parsed with the current culture like the parent dates, and
                                    ' text holding only a date gives midnight. A failure here
                                    ' stops this memo's remaining top-level lines, after the
                                    ' earlier ones were already inserted.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(creditMemoLineRetX.ServiceDate))
                                    fields = fields & ",ServiceDate"
                                    values = values & ",@ServiceDate"
                                End If
                                If creditMemoLineRetX.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", creditMemoLineRetX.SalesTaxCodeRef_ListID)
                                    fields = fields & ",SalesTaxCodeRef_ListID"
                                    values = values & ",@SalesTaxCodeRef_ListID"
                                End If
                                If creditMemoLineRetX.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", creditMemoLineRetX.SalesTaxCodeRef_FullName)
                                    fields = fields & ",SalesTaxCodeRef_FullName"
                                    values = values & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' Only "True" or "False" parse. Other text throws and stops this
                                ' memo's remaining lines.
                                If creditMemoLineRetX.IsTaxable <> "" Then
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(creditMemoLineRetX.IsTaxable))
                                    fields = fields & ",IsTaxable"
                                    values = values & ",@IsTaxable"
                                End If
                                If creditMemoLineRetX.Other1 <> "" Then
                                    ' Other1 and Other2 are passed as free text with no parsing,
                                    ' so they cannot throw here. Any rejection would come from the
                                    ' database when the statement runs.
                                    .Parameters.AddWithValue("@Other1", creditMemoLineRetX.Other1)
                                    fields = fields & ",Other1"
                                    values = values & ",@Other1"
                                End If
                                If creditMemoLineRetX.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", creditMemoLineRetX.Other2)
                                    fields = fields & ",Other2"
                                    values = values & ",@Other2"
                                End If
                                If creditMemoLineRetX.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", creditMemoLineRetX.CCTII_CreditCardNumber)
                                    fields = fields & ",CCTII_CreditCardNumber"
                                    values = values & ",@CCTII_CreditCardNumber"
                                End If
                                If creditMemoLineRetX.CCTII_ExpirationMonth <> "" Then
                                    ' Month and year must be plain integers; "03" parses as 3.
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(creditMemoLineRetX.CCTII_ExpirationMonth))
                                    fields = fields & ",CCTII_ExpirationMonth"
                                    values = values & ",@CCTII_ExpirationMonth"
                                End If
                                If creditMemoLineRetX.CCTII_ExpirationYear <> "" Then
                                    ' Parsed as a plain integer with no range check, so "2" stays
                                    ' 2 and is not widened to four digits. A leading sign or
                                    ' surrounding spaces are accepted by Int32.Parse.
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(creditMemoLineRetX.CCTII_ExpirationYear))
                                    fields = fields & ",CCTII_ExpirationYear"
                                    values = values & ",@CCTII_ExpirationYear"
                                End If
                                If creditMemoLineRetX.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", creditMemoLineRetX.CCTII_NameOnCard)
                                    fields = fields & ",CCTII_NameOnCard"
                                    values = values & ",@CCTII_NameOnCard"
                                End If
                                If creditMemoLineRetX.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", creditMemoLineRetX.CCTII_CreditCardAddress)
                                    fields = fields & ",CCTII_CreditCardAddress"
                                    values = values & ",@CCTII_CreditCardAddress"
                                End If
                                If creditMemoLineRetX.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", creditMemoLineRetX.CCTII_CreditCardPostalCode)
                                    fields = fields & ",CCTII_CreditCardPostalCode"
                                    values = values & ",@CCTII_CreditCardPostalCode"
                                End If
                                If creditMemoLineRetX.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", creditMemoLineRetX.CCTII_CommercialCardCode)
                                    fields = fields & ",CCTII_CommercialCardCode"
                                    values = values & ",@CCTII_CommercialCardCode"
                                End If
                                If creditMemoLineRetX.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", creditMemoLineRetX.CCTII_TransactionMode)
                                    fields = fields & ",CCTII_TransactionMode"
                                    values = values & ",@CCTII_TransactionMode"
                                End If
                                If creditMemoLineRetX.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", creditMemoLineRetX.CCTII_CreditCardTxnType)
                                    fields = fields & ",CCTII_CreditCardTxnType"
                                    values = values & ",@CCTII_CreditCardTxnType"
                                End If
                                ' Parsed as a 32-bit integer. A non-numeric result code throws.
                                If creditMemoLineRetX.CCTRI_ResultCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(creditMemoLineRetX.CCTRI_ResultCode))
                                    fields = fields & ",CCTRI_ResultCode"
                                    values = values & ",@CCTRI_ResultCode"
                                End If
                                If creditMemoLineRetX.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", creditMemoLineRetX.CCTRI_ResultMessage)
                                    fields = fields & ",CCTRI_ResultMessage"
                                    values = values & ",@CCTRI_ResultMessage"
                                End If
                                If creditMemoLineRetX.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", creditMemoLineRetX.CCTRI_CreditCardTransID)
                                    fields = fields & ",CCTRI_CreditCardTransID"
                                    values = values & ",@CCTRI_CreditCardTransID"
                                End If
                                If creditMemoLineRetX.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", creditMemoLineRetX.CCTRI_MerchantAccountNumber)
                                    fields = fields & ",CCTRI_MerchantAccountNumber"
                                    values = values & ",@CCTRI_MerchantAccountNumber"
                                End If
                                If creditMemoLineRetX.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", creditMemoLineRetX.CCTRI_AuthorizationCode)
                                    fields = fields & ",CCTRI_AuthorizationCode"
                                    values = values & ",@CCTRI_AuthorizationCode"
                                End If
                                If creditMemoLineRetX.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", creditMemoLineRetX.CCTRI_AVSStreet)
                                    fields = fields & ",CCTRI_AVSStreet"
                                    values = values & ",@CCTRI_AVSStreet"
                                End If
                                If creditMemoLineRetX.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", creditMemoLineRetX.CCTRI_AVSZip)
                                    fields = fields & ",CCTRI_AVSZip"
                                    values = values & ",@CCTRI_AVSZip"
                                End If
                                If creditMemoLineRetX.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", creditMemoLineRetX.CCTRI_CardSecurityCodeMatch)
                                    fields = fields & ",CCTRI_CardSecurityCodeMatch"
                                    values = values & ",@CCTRI_CardSecurityCodeMatch"
                                End If
                                If creditMemoLineRetX.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", creditMemoLineRetX.CCTRI_ReconBatchID)
                                    fields = fields & ",CCTRI_ReconBatchID"
                                    values = values & ",@CCTRI_ReconBatchID"
                                End If
                                If creditMemoLineRetX.CCTRI_PaymentGroupingCode <> "" Then
                                    ' Parsed as a 32-bit integer, like the result code.
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(creditMemoLineRetX.CCTRI_PaymentGroupingCode))
                                    fields = fields & ",CCTRI_PaymentGroupingCode"
                                    values = values & ",@CCTRI_PaymentGroupingCode"
                                End If
                                If creditMemoLineRetX.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", creditMemoLineRetX.CCTRI_PaymentStatus)
                                    fields = fields & ",CCTRI_PaymentStatus"
                                    values = values & ",@CCTRI_PaymentStatus"
                                End If
                                ' Parsed with the current culture, like the parent dates.
                                If creditMemoLineRetX.CCTRI_TxnAuthorizationTime <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(creditMemoLineRetX.CCTRI_TxnAuthorizationTime))
                                    fields = fields & ",CCTRI_TxnAuthorizationTime"
                                    values = values & ",@CCTRI_TxnAuthorizationTime"
                                End If
                                If creditMemoLineRetX.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' Parsed as a 32-bit integer, so values above 2,147,483,647
                                    ' throw OverflowException.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(creditMemoLineRetX.CCTRI_TxnAuthorizationStamp))
                                    fields = fields & ",CCTRI_TxnAuthorizationStamp"
                                    values = values & ",@CCTRI_TxnAuthorizationStamp"
                                End If
                                If creditMemoLineRetX.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", creditMemoLineRetX.CCTRI_ClientTransID)
                                    fields = fields & ",CCTRI_ClientTransID"
                                    values = values & ",@CCTRI_ClientTransID"
                                End If
                                ' All fifteen custom fields are named in every line insert, so
                                ' each column must exist in creditmemolineret.
                                If creditMemoLineRetX.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", creditMemoLineRetX.CustomField1)
                                Else     ' force the insert of this empty customfield before adding the data from the next fields. Just so this FO will show up at the end of the INSERT statement fields list when other FOs might be missing data(and not show up at the end of a plain IF coded list.
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' For a line with only TxnLineID set and a SeqNum of -1, the
                                ' statement names sixteen columns: TxnLineID followed by
                                ' CustomField1 to CustomField15. The command holds sixteen
                                ' parameters in that same order.
                                fields = fields & ",CustomField1"
                                values = values & ",@CustomField1"
                                If creditMemoLineRetX.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", creditMemoLineRetX.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField2"
                                values = values & ",@CustomField2"
                                If creditMemoLineRetX.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", creditMemoLineRetX.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField3"
                                values = values & ",@CustomField3"
                                If creditMemoLineRetX.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", creditMemoLineRetX.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField4"
                                values = values & ",@CustomField4"
                                If creditMemoLineRetX.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", creditMemoLineRetX.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField5"
                                values = values & ",@CustomField5"
                                If creditMemoLineRetX.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", creditMemoLineRetX.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField6"
                                values = values & ",@CustomField6"
                                If creditMemoLineRetX.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", creditMemoLineRetX.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField7"
                                values = values & ",@CustomField7"
                                If creditMemoLineRetX.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", creditMemoLineRetX.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField8"
                                values = values & ",@CustomField8"
                                If creditMemoLineRetX.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", creditMemoLineRetX.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField9"
                                values = values & ",@CustomField9"
                                If creditMemoLineRetX.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", creditMemoLineRetX.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField10"
                                values = values & ",@CustomField10"
                                If creditMemoLineRetX.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", creditMemoLineRetX.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField11"
                                values = values & ",@CustomField11"
                                If creditMemoLineRetX.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", creditMemoLineRetX.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField12"
                                values = values & ",@CustomField12"
                                If creditMemoLineRetX.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", creditMemoLineRetX.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField13"
                                values = values & ",@CustomField13"
                                If creditMemoLineRetX.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", creditMemoLineRetX.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField14"
                                values = values & ",@CustomField14"
                                If creditMemoLineRetX.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", creditMemoLineRetX.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField15"
                                values = values & ",@CustomField15"
                                ' Left out when empty, so the column takes its default.
                                If creditMemoLineRetX.PARENT_IDKEY <> "" Then
                                    ' Taken from the line itself; this pass does not copy
                                    ' creditMemoX.TxnID into it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", creditMemoLineRetX.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' Empty for lines outside a group, so the column is left out and
                                ' takes its default.
                                If creditMemoLineRetX.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", creditMemoLineRetX.GroupPARENT_IDKEY)
                                    fields = fields & ",GroupPARENT_IDKEY"
                                    values = values & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Any other value is sent as
                                ' text.
                                If creditMemoLineRetX.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", creditMemoLineRetX.SeqNum.ToString())
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                ' The column order in fields, the placeholder order in values and
                                ' the parameter order must all match.
                                SQLcmd = SQLcmd & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' A failure here leaves this memo's lines partly rewritten and ends
                            ' the memo's pass; the next memo continues.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        ' Reached only when every top-level line of the memo was written. A
                        ' failure in any line goes to the Catch and skips this event.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        'log the error and keep going
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & creditMemoX.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                        ' Passes the same TableNameQB and context text as the parent loop, so the
                        ' NewError call itself does not say which table failed. Only the log entry
                        ' above, with its statement text, shows that.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            '-- DELETE creditMemoLineGroupRetList
            ' We are going to delete then re-insert all children records in the subtable for the parent record being processed(that we just re-populated).
            ' This will ensure the subtable child is refreshed with the QB data. Otherwise we only delete a non-existing child but do not re-insert new child. 
            '  lets populate the children tables
            For Each creditMemoX As CreditMemo In _creditMemoList
                ' Runs after the plain-line pass, so the group lines inserted below are not
                ' touched by that pass's delete of this memo's lines.
                If creditMemoX.creditMemoLineGroupRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Both earlier passes are complete for every memo when this check
                            ' runs. A cancel here therefore affects only group rows and the lines
                            ' inside groups, for this memo and every later one.
                            Exit Sub
                        End If

                        ' Called with the memo's TxnID, as in the earlier passes. The lines inside
                        ' groups are handled separately, per group, by
                        ' DeleteChildGroupRecordFromDB inside the loop, keyed by the group's
                        ' TxnLineID.
                        DeleteChildRecordFromDB("creditmemolinegroupret", creditMemoX.TxnID)
                        RaiseEvent ChildTableEvent("CreditMemoLineGroupRet")

                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")
                        Dim recX As Long = 0
                        For Each creditMemoLineGroupRetX As CreditMemoLineGroupRet In creditMemoX.creditMemoLineGroupRetList
                            recX = recX + 1
                            ' lineGACount counts groups only; the lines inside each group are not
                            ' counted.
                            RaiseEvent ChildRecordEvent(recX, lineGACount)

                            fields = ""
                            values = ""
                            SQLcmd = "INSERT INTO creditmemolinegroupret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' As the only field without a leading comma, the group's TxnLineID
                                ' must be present for this statement to be well-formed. The same
                                ' value is passed to DeleteChildGroupRecordFromDB after the group
                                ' row is written.
                                If creditMemoLineGroupRetX.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", creditMemoLineGroupRetX.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If creditMemoLineGroupRetX.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", creditMemoLineGroupRetX.ItemGroupRef_ListID)
                                    fields = fields & ",ItemGroupRef_ListID"
                                    values = values & ",@ItemGroupRef_ListID"
                                End If
                                If creditMemoLineGroupRetX.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", creditMemoLineGroupRetX.ItemGroupRef_FullName)
                                    fields = fields & ",ItemGroupRef_FullName"
                                    values = values & ",@ItemGroupRef_FullName"
                                End If
                                ' Desc is bracketed as a reserved word, as in the line insert.
                                If creditMemoLineGroupRetX.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", creditMemoLineGroupRetX.Desc)
                                    fields = fields & ",[Desc]"
                                    values = values & ",@FooDesc"
                                End If
                                If creditMemoLineGroupRetX.Quantity <> "" Then
                                    ' The group's quantity is stored as given. It is not
                                    ' multiplied into the quantities of the lines inside the
                                    ' group, which are written below from their own values.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(creditMemoLineGroupRetX.Quantity))
                                    fields = fields & ",Quantity"
                                    values = values & ",@Quantity"
                                End If
                                ' Only "True" or "False" parse.
                                If creditMemoLineGroupRetX.IsPrintItemsInGroup <> "" Then
                                    ' The flag is only stored. The group's own lines below are
                                    ' written to creditmemolineret whether it is true or false, so
                                    ' it does not change which rows exist.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(creditMemoLineGroupRetX.IsPrintItemsInGroup))
                                    fields = fields & ",IsPrintItemsInGroup"
                                    values = values & ",@IsPrintItemsInGroup"
                                End If
                                ' Decimal parsing with the current culture; a failure stops this
                                ' memo's remaining groups.
                                If creditMemoLineGroupRetX.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(creditMemoLineGroupRetX.TotalAmount))
                                    fields = fields & ",TotalAmount"
                                    values = values & ",@TotalAmount"
                                End If
                                If creditMemoLineGroupRetX.ServiceDate <> "" Then
                                    ' The group's ServiceDate is stored on the group row only. It
                                    ' is not copied to the lines inside the group, which carry
                                    ' their own ServiceDate in the loop below.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(creditMemoLineGroupRetX.ServiceDate))
                                    fields = fields & ",ServiceDate"
                                    values = values & ",@ServiceDate"
                                End If
                                If creditMemoLineGroupRetX.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", creditMemoLineGroupRetX.OverrideUOMSetRef_ListID)
                                    fields = fields & ",OverrideUOMSetRef_ListID"
                                    values = values & ",@OverrideUOMSetRef_ListID"
                                End If
                                If creditMemoLineGroupRetX.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", creditMemoLineGroupRetX.OverrideUOMSetRef_FullName)
                                    fields = fields & ",OverrideUOMSetRef_FullName"
                                    values = values & ",@OverrideUOMSetRef_FullName"
                                End If
                                If creditMemoLineGroupRetX.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", creditMemoLineGroupRetX.UnitOfMeasure)
                                    fields = fields & ",UnitOfMeasure"
                                    values = values & ",@UnitOfMeasure"
                                End If
                                ' All fifteen custom fields are named in every group insert, so
                                ' each column must exist in creditmemolinegroupret.
                                If creditMemoLineGroupRetX.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", creditMemoLineGroupRetX.CustomField1)
                                Else     ' force the insert of this empty customfield before adding the data from the next fields. Just so this FO will show up at the end of the INSERT statement fields list when other FOs might be missing data(and not show up at the end of a plain IF coded list.
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Take a group with only TxnLineID and ItemGroupRef_ListID set and
                                ' a SeqNum of -1. Its statement names seventeen columns: those
                                ' two, then CustomField1 to CustomField15. Seventeen parameters
                                ' are added in the same order.
                                fields = fields & ",CustomField1"
                                values = values & ",@CustomField1"
                                If creditMemoLineGroupRetX.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", creditMemoLineGroupRetX.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField2"
                                values = values & ",@CustomField2"
                                If creditMemoLineGroupRetX.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", creditMemoLineGroupRetX.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField3"
                                values = values & ",@CustomField3"
                                If creditMemoLineGroupRetX.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", creditMemoLineGroupRetX.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField4"
                                values = values & ",@CustomField4"
                                If creditMemoLineGroupRetX.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", creditMemoLineGroupRetX.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField5"
                                values = values & ",@CustomField5"
                                If creditMemoLineGroupRetX.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", creditMemoLineGroupRetX.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField6"
                                values = values & ",@CustomField6"
                                If creditMemoLineGroupRetX.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", creditMemoLineGroupRetX.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField7"
                                values = values & ",@CustomField7"
                                If creditMemoLineGroupRetX.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", creditMemoLineGroupRetX.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField8"
                                values = values & ",@CustomField8"
                                If creditMemoLineGroupRetX.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", creditMemoLineGroupRetX.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField9"
                                values = values & ",@CustomField9"
                                If creditMemoLineGroupRetX.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", creditMemoLineGroupRetX.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField10"
                                values = values & ",@CustomField10"
                                If creditMemoLineGroupRetX.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", creditMemoLineGroupRetX.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField11"
                                values = values & ",@CustomField11"
                                If creditMemoLineGroupRetX.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", creditMemoLineGroupRetX.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField12"
                                values = values & ",@CustomField12"
                                If creditMemoLineGroupRetX.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", creditMemoLineGroupRetX.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField13"
                                values = values & ",@CustomField13"
                                If creditMemoLineGroupRetX.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", creditMemoLineGroupRetX.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField14"
                                values = values & ",@CustomField14"
                                If creditMemoLineGroupRetX.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", creditMemoLineGroupRetX.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                fields = fields & ",CustomField15"
                                values = values & ",@CustomField15"
                                If creditMemoLineGroupRetX.PARENT_IDKEY <> "" Then
                                    ' Taken from the group as it stands. This pass does not copy
                                    ' creditMemoX.TxnID into it, just as the linked and line
                                    ' passes do not.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", creditMemoLineGroupRetX.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' Left out when empty, so the column takes its default.
                                If creditMemoLineGroupRetX.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", creditMemoLineGroupRetX.GroupPARENT_IDKEY)
                                    fields = fields & ",GroupPARENT_IDKEY"
                                    values = values & ",@GroupPARENT_IDKEY"
                                End If
                                If creditMemoLineGroupRetX.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", creditMemoLineGroupRetX.SeqNum.ToString())
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                SQLcmd = SQLcmd & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' The group row is written before its lines, so a failure in a line
                            ' leaves the group row in place without its full set of lines.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                            ' This must run after the group row is inserted and before the group's
                            ' own lines are inserted below. Running it after the loop would remove
                            ' the lines just written. Skipping it would leave the previous copies
                            ' of this group's lines next to the new ones. The plain-line pass
                            ' above already cleared and rewrote creditmemolineret for this memo by
                            ' TxnID, and these group lines are added to that table afterwards.
                            Call DeleteChildGroupRecordFromDB("creditmemolineret", creditMemoLineGroupRetX.TxnLineID) ' delete all Line detail rec from db that followed the Group line rec

                            ' This block repeats the column list of the plain-line insert in the
                            ' creditmemolineret pass above, field for field. A column added,
                            ' removed or retyped there must be changed here too, or rows written
                            ' from groups will differ from top-level lines.
                            For Each creditMemoLineRetX As CreditMemoLineRet In creditMemoLineGroupRetX.creditMemoLineRetList
                                ' SQLcmd is reset per line, so the error log shows the statement
                                ' that failed.
                                fields = ""
                                values = ""
                                ' Each group line gets a fresh command and a statement with the
                                ' same prefix as the plain-line pass. Top-level lines and lines
                                ' inside groups thus land in the same creditmemolineret table, and
                                ' differ only in the values they carry, such as GroupPARENT_IDKEY.
                                SQLcmd = "INSERT INTO creditmemolineret ( "
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()
                                    ' TxnLineID is the only field without a leading comma, so it
                                    ' must be present for the statement to be well-formed.
                                    If creditMemoLineRetX.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", creditMemoLineRetX.TxnLineID)
                                        fields = fields & "TxnLineID"
                                        values = values & "@TxnLineID"
                                    End If
                                    If creditMemoLineRetX.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", creditMemoLineRetX.ItemRef_ListID)
                                        fields = fields & ",ItemRef_ListID"
                                        values = values & ",@ItemRef_ListID"
                                    End If
                                    If creditMemoLineRetX.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", creditMemoLineRetX.ItemRef_FullName)
                                        fields = fields & ",ItemRef_FullName"
                                        values = values & ",@ItemRef_FullName"
                                    End If
                                    If creditMemoLineRetX.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", creditMemoLineRetX.Desc)
                                        fields = fields & ",[Desc]"
                                        values = values & ",@FooDesc"
                                    End If
                                    If creditMemoLineRetX.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(creditMemoLineRetX.Quantity))
                                        fields = fields & ",Quantity"
                                        values = values & ",@Quantity"
                                    End If
                                    If creditMemoLineRetX.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", creditMemoLineRetX.UnitOfMeasure)
                                        fields = fields & ",UnitOfMeasure"
                                        values = values & ",@UnitOfMeasure"
                                    End If
                                    If creditMemoLineRetX.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", creditMemoLineRetX.OverrideUOMSetRef_ListID)
                                        fields = fields & ",OverrideUOMSetRef_ListID"
                                        values = values & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If creditMemoLineRetX.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", creditMemoLineRetX.OverrideUOMSetRef_FullName)
                                        fields = fields & ",OverrideUOMSetRef_FullName"
                                        values = values & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If creditMemoLineRetX.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(creditMemoLineRetX.Rate))
                                        fields = fields & ",Rate"
                                        values = values & ",@Rate"
                                    End If
                                    If creditMemoLineRetX.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(creditMemoLineRetX.RatePercent))
                                        fields = fields & ",RatePercent"
                                        values = values & ",@RatePercent"
                                    End If
                                    If creditMemoLineRetX.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", creditMemoLineRetX.ClassRef_ListID)
                                        fields = fields & ",ClassRef_ListID"
                                        values = values & ",@ClassRef_ListID"
                                    End If
                                    If creditMemoLineRetX.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", creditMemoLineRetX.ClassRef_FullName)
                                        fields = fields & ",ClassRef_FullName"
                                        values = values & ",@ClassRef_FullName"
                                    End If
                                    If creditMemoLineRetX.Amount <> "" Then
                                        ' As in the plain-line pass, Amount is stored as given.
                                        ' The amounts of a group's lines are not summed into the
                                        ' group's TotalAmount here; the group row was already
                                        ' written from its own TotalAmount.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(creditMemoLineRetX.Amount))
                                        fields = fields & ",Amount"
                                        values = values & ",@Amount"
                                    End If
                                    If creditMemoLineRetX.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(creditMemoLineRetX.TaxAmount))
                                        fields = fields & ",TaxAmount"
                                        values = values & ",@TaxAmount"
                                    End If
                                    If creditMemoLineRetX.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", creditMemoLineRetX.InvSiteRef_ListID)
                                        fields = fields & ",InvSiteRef_ListID"
                                        values = values & ",@InvSiteRef_ListID"
                                    End If
                                    If creditMemoLineRetX.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", creditMemoLineRetX.InvSiteRef_FullName)
                                        fields = fields & ",InvSiteRef_FullName"
                                        values = values & ",@InvSiteRef_FullName"
                                    End If
                                    If creditMemoLineRetX.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", creditMemoLineRetX.InvSiteLocRef_ListID)
                                        fields = fields & ",InvSiteLocRef_ListID"
                                        values = values & ",@InvSiteLocRef_ListID"
                                    End If
                                    If creditMemoLineRetX.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", creditMemoLineRetX.InvSiteLocRef_FullName)
                                        fields = fields & ",InvSiteLocRef_FullName"
                                        values = values & ",@InvSiteLocRef_FullName"
                                    End If
                                    If creditMemoLineRetX.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", creditMemoLineRetX.SerialNumber)
                                        fields = fields & ",SerialNumber"
                                        values = values & ",@SerialNumber"
                                    End If
                                    If creditMemoLineRetX.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", creditMemoLineRetX.LotNumber)
                                        fields = fields & ",LotNumber"
                                        values = values & ",@LotNumber"
                                    End If
                                    If creditMemoLineRetX.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(creditMemoLineRetX.ServiceDate))
                                        fields = fields & ",ServiceDate"
                                        values = values & ",@ServiceDate"
                                    End If
                                    If creditMemoLineRetX.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", creditMemoLineRetX.SalesTaxCodeRef_ListID)
                                        fields = fields & ",SalesTaxCodeRef_ListID"
                                        values = values & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If creditMemoLineRetX.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", creditMemoLineRetX.SalesTaxCodeRef_FullName)
                                        fields = fields & ",SalesTaxCodeRef_FullName"
                                        values = values & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If creditMemoLineRetX.IsTaxable <> "" Then
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(creditMemoLineRetX.IsTaxable))
                                        fields = fields & ",IsTaxable"
                                        values = values & ",@IsTaxable"
                                    End If
                                    If creditMemoLineRetX.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", creditMemoLineRetX.Other1)
                                        fields = fields & ",Other1"
                                        values = values & ",@Other1"
                                    End If
                                    If creditMemoLineRetX.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", creditMemoLineRetX.Other2)
                                        fields = fields & ",Other2"
                                        values = values & ",@Other2"
                                    End If
                                    If creditMemoLineRetX.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", creditMemoLineRetX.CCTII_CreditCardNumber)
                                        fields = fields & ",CCTII_CreditCardNumber"
                                        values = values & ",@CCTII_CreditCardNumber"
                                    End If
                                    If creditMemoLineRetX.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(creditMemoLineRetX.CCTII_ExpirationMonth))
                                        fields = fields & ",CCTII_ExpirationMonth"
                                        values = values & ",@CCTII_ExpirationMonth"
                                    End If
                                    If creditMemoLineRetX.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(creditMemoLineRetX.CCTII_ExpirationYear))
                                        fields = fields & ",CCTII_ExpirationYear"
                                        values = values & ",@CCTII_ExpirationYear"
                                    End If
                                    If creditMemoLineRetX.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", creditMemoLineRetX.CCTII_NameOnCard)
                                        fields = fields & ",CCTII_NameOnCard"
                                        values = values & ",@CCTII_NameOnCard"
                                    End If
                                    If creditMemoLineRetX.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", creditMemoLineRetX.CCTII_CreditCardAddress)
                                        fields = fields & ",CCTII_CreditCardAddress"
                                        values = values & ",@CCTII_CreditCardAddress"
                                    End If
                                    If creditMemoLineRetX.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", creditMemoLineRetX.CCTII_CreditCardPostalCode)
                                        fields = fields & ",CCTII_CreditCardPostalCode"
                                        values = values & ",@CCTII_CreditCardPostalCode"
                                    End If
                                    If creditMemoLineRetX.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", creditMemoLineRetX.CCTII_CommercialCardCode)
                                        fields = fields & ",CCTII_CommercialCardCode"
                                        values = values & ",@CCTII_CommercialCardCode"
                                    End If
                                    If creditMemoLineRetX.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", creditMemoLineRetX.CCTII_TransactionMode)
                                        fields = fields & ",CCTII_TransactionMode"
                                        values = values & ",@CCTII_TransactionMode"
                                    End If
                                    If creditMemoLineRetX.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", creditMemoLineRetX.CCTII_CreditCardTxnType)
                                        fields = fields & ",CCTII_CreditCardTxnType"
                                        values = values & ",@CCTII_CreditCardTxnType"
                                    End If
                                    If creditMemoLineRetX.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(creditMemoLineRetX.CCTRI_ResultCode))
                                        fields = fields & ",CCTRI_ResultCode"
                                        values = values & ",@CCTRI_ResultCode"
                                    End If
                                    If creditMemoLineRetX.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", creditMemoLineRetX.CCTRI_ResultMessage)
                                        fields = fields & ",CCTRI_ResultMessage"
                                        values = values & ",@CCTRI_ResultMessage"
                                    End If
                                    If creditMemoLineRetX.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", creditMemoLineRetX.CCTRI_CreditCardTransID)
                                        fields = fields & ",CCTRI_CreditCardTransID"
                                        values = values & ",@CCTRI_CreditCardTransID"
                                    End If
                                    If creditMemoLineRetX.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", creditMemoLineRetX.CCTRI_MerchantAccountNumber)
                                        fields = fields & ",CCTRI_MerchantAccountNumber"
                                        values = values & ",@CCTRI_MerchantAccountNumber"
                                    End If
                                    If creditMemoLineRetX.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", creditMemoLineRetX.CCTRI_AuthorizationCode)
                                        fields = fields & ",CCTRI_AuthorizationCode"
                                        values = values & ",@CCTRI_AuthorizationCode"
                                    End If
                                    If creditMemoLineRetX.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", creditMemoLineRetX.CCTRI_AVSStreet)
                                        fields = fields & ",CCTRI_AVSStreet"
                                        values = values & ",@CCTRI_AVSStreet"
                                    End If
                                    If creditMemoLineRetX.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", creditMemoLineRetX.CCTRI_AVSZip)
                                        fields = fields & ",CCTRI_AVSZip"
                                        values = values & ",@CCTRI_AVSZip"
                                    End If
                                    If creditMemoLineRetX.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", creditMemoLineRetX.CCTRI_CardSecurityCodeMatch)
                                        fields = fields & ",CCTRI_CardSecurityCodeMatch"
                                        values = values & ",@CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If creditMemoLineRetX.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", creditMemoLineRetX.CCTRI_ReconBatchID)
                                        fields = fields & ",CCTRI_ReconBatchID"
                                        values = values & ",@CCTRI_ReconBatchID"
                                    End If
                                    If creditMemoLineRetX.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(creditMemoLineRetX.CCTRI_PaymentGroupingCode))
                                        fields = fields & ",CCTRI_PaymentGroupingCode"
                                        values = values & ",@CCTRI_PaymentGroupingCode"
                                    End If
                                    If creditMemoLineRetX.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", creditMemoLineRetX.CCTRI_PaymentStatus)
                                        fields = fields & ",CCTRI_PaymentStatus"
                                        values = values & ",@CCTRI_PaymentStatus"
                                    End If
                                    If creditMemoLineRetX.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(creditMemoLineRetX.CCTRI_TxnAuthorizationTime))
                                        fields = fields & ",CCTRI_TxnAuthorizationTime"
                                        values = values & ",@CCTRI_TxnAuthorizationTime"
                                    End If
                                    If creditMemoLineRetX.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(creditMemoLineRetX.CCTRI_TxnAuthorizationStamp))
                                        fields = fields & ",CCTRI_TxnAuthorizationStamp"
                                        values = values & ",@CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If creditMemoLineRetX.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", creditMemoLineRetX.CCTRI_ClientTransID)
                                        fields = fields & ",CCTRI_ClientTransID"
                                        values = values & ",@CCTRI_ClientTransID"
                                    End If
                                    If creditMemoLineRetX.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", creditMemoLineRetX.CustomField1)
                                    Else     ' force the insert of this empty customfield before adding the data from the next fields. Just so this FO will show up at the end of the INSERT statement fields list when other FOs might be missing data(and not show up at the end of a plain IF coded list.
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                    If creditMemoLineRetX.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", creditMemoLineRetX.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                    If creditMemoLineRetX.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", creditMemoLineRetX.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                    If creditMemoLineRetX.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", creditMemoLineRetX.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                    If creditMemoLineRetX.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", creditMemoLineRetX.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                    If creditMemoLineRetX.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", creditMemoLineRetX.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                    If creditMemoLineRetX.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", creditMemoLineRetX.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                    If creditMemoLineRetX.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", creditMemoLineRetX.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                    If creditMemoLineRetX.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", creditMemoLineRetX.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                    If creditMemoLineRetX.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", creditMemoLineRetX.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                    If creditMemoLineRetX.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", creditMemoLineRetX.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                    If creditMemoLineRetX.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", creditMemoLineRetX.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                    If creditMemoLineRetX.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", creditMemoLineRetX.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                    If creditMemoLineRetX.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", creditMemoLineRetX.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                    If creditMemoLineRetX.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", creditMemoLineRetX.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                    If creditMemoLineRetX.PARENT_IDKEY <> "" Then
                                        ' Taken from the line as it stands. This loop copies
                                        ' neither the memo's TxnID nor the group's TxnLineID into
                                        ' it. The tie between a group line and its memo or group
                                        ' rests on the values the line already carries.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", creditMemoLineRetX.PARENT_IDKEY)
                                        fields = fields & ",PARENT_IDKEY"
                                        values = values & ",@PARENT_IDKEY"
                                    End If
                                    ' For lines inside a group this is expected to be set. When it
                                    ' is empty the column is left out and takes its default.
                                    If creditMemoLineRetX.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", creditMemoLineRetX.GroupPARENT_IDKEY)
                                        fields = fields & ",GroupPARENT_IDKEY"
                                        values = values & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 leaves the column out. Any other value is
                                    ' sent as text.
                                    If creditMemoLineRetX.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", creditMemoLineRetX.SeqNum.ToString())
                                        fields = fields & ",SeqNum"
                                        values = values & ",@SeqNum"
                                    End If
                                    ' For example, a group line with TxnLineID, ItemRef_FullName
                                    ' and GroupPARENT_IDKEY set and SeqNum 1 names nineteen
                                    ' columns. They are TxnLineID, ItemRef_FullName, CustomField1
                                    ' to CustomField15, GroupPARENT_IDKEY and SeqNum, with
                                    ' nineteen parameters in that order.
                                    SQLcmd = SQLcmd & fields & " ) VALUES ( " & values & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLcmd
                                End With
                                ' Each line is its own statement. A failure here ends the group
                                ' pass for this memo: later groups are not written, and groups
                                ' already written stay.
                                commandAccess.ExecuteNonQuery()
                                ' Once the last line of this group is written, the outer loop
                                ' moves to the next group. That group's row is inserted and its
                                ' old lines are deleted before its own new lines are written, so
                                ' each group is finished before the next one starts.
                                commandAccess.Dispose()
                            Next
                        Next
                        ' Raised only when every group and group line of this memo was written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        'log the error and keep going
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & creditMemoX.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                        ' Only this memo's groups are affected; the pass continues with the next
                        ' memo.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub

#End Region

End Class
