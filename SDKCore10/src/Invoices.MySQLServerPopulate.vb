Imports System.Text.RegularExpressions
Partial Public Class Invoices

    ''' <summary>
    ''' Writes a batch of invoices to MySQL in two stages. First, each invoice row is updated when
    ''' the lookup finds its TxnID and inserted otherwise. Then, if gSupportSubTablesPopulate is
    ''' set, three passes rewrite each invoice's linked transactions, invoice lines, and line groups
    ''' together with their own lines. oConnMySQL must already be open. Each statement runs by
    ''' itself and no transaction is started here, so rows written before a failure or a cancel stay
    ''' written. A failure is logged per invoice and the loop continues with the next one.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _invoiceList As List(Of Invoice))
        ' sqlSelect is given the same existence query each time the lookup runs, and it is read
        ' only when the lookup command is built. Keeping it apart from sqlStatement means the
        ' query text never mixes into the write statement that the chosen branch assembles
        ' afterwards. An invoice that skips the lookup leaves sqlSelect holding the text from the
        ' last invoice that ran it, and nothing reads it again.
        Dim sqlSelect As String = ""
        ' The update branch builds sqlStatement one clause at a time from its "UPDATE invoice Set
        ' " prefix and adds the WHERE clause last. Every INSERT works differently, for the invoice
        ' and for each child row. It collects its column names and placeholders in valueFields and
        ' insertValues, then joins them into sqlStatement in one concatenation after the last
        ' field has been examined. In both cases the text is complete before it is assigned to the
        ' command.
        Dim sqlStatement As String = ""
        ' valueFields and insertValues grow in lockstep. Each step that appends a column name here
        ' appends the matching placeholder to insertValues at the same position. For example,
        ' after TxnID and Memo the two lists read "TxnID,Memo" and "@TxnID,@Memo". If a field were
        ' added to only one list, each later value would line up with the wrong column, or the
        ' counts would differ and MySQL would reject the INSERT.
        Dim valueFields As String = ""
        Dim insertValues As String = ""

        ' objResultScalar is declared once for the whole batch and is not reset for each invoice.
        ' When the lookup below is skipped, it keeps its last value. That value is 0 unless an
        ' earlier invoice ran the lookup.
        Dim objResultScalar As Object = 0
        ' These three totals add up the child list sizes of each invoice whose parent row was
        ' written. They are passed as the total in ChildRecordEvent during the child passes.
        Dim linkedTxnCount As Long = 0
        ' invoiceLineRetCount sums only the lines held directly by each invoice, and lines nested
        ' inside groups are never added to it. For example, an invoice with 2 direct lines and 1
        ' group holding 5 lines adds 2 here and 1 to the group total, and its 5 grouped lines are
        ' counted in no total. An invoice whose lines all sit in groups adds zero here.
        Dim invoiceLineRetCount As Long = 0
        ' invoiceLineGroupRetCount counts group rows alone, however many lines each group holds.
        ' Two written invoices with 3 groups and 1 group give a total of 4, and that 4 is the
        ' second argument of every ChildRecordEvent raised in the group pass. The groups of an
        ' invoice whose parent write failed are still visited by that pass but are not part of the
        ' 4.
        Dim invoiceLineGroupRetCount As Long = 0

        'Populate existing table
        For Each entity As Invoice In _invoiceList
            ' The Try spans one invoice, from the cancel check through the progress event and the
            ' three child totals. When anything inside throws, whether the lookup, a conversion or
            ' the write itself, the remaining steps for that invoice are all skipped. RecordEvent
            ' is not raised for it, neither row counter moves, and its child lists do not enter
            ' the totals. The next invoice then starts building its own statement from an empty
            ' string.
            Try
                ' Cancellation is checked before each invoice's statement is built. Exit Sub also
                ' skips all three child passes, so invoices already written in this call keep
                ' their parent rows without the child rows from this run.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving so that listeners learn of the stop,
                    ' because no further status, record or child events follow in this call.
                    ' gCancel is only read in this method and never cleared. As long as it stays
                    ' True, a later call also stops at the first invoice it reaches, before
                    ' writing anything.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside the Try without entering the Catch, so a cancel
                    ' is neither logged as an error nor reported through NewError. gRowsAdded and
                    ' gRowsUpdated keep the values they reached for the invoices already written.
                    Exit Sub
                End If

                ' sqlStatement, valueFields and insertValues are shared by every statement in the
                ' method. Each is rebuilt from empty before it is used.
                sqlStatement = ""
                ' StatusEvent is raised once per invoice with the same fixed text, before the
                ' lookup and before any conversion. A listener sees it even for an invoice that
                ' then fails, so status events can outnumber RecordEvent calls in the same run.
                ' For example, ten invoices of which two fail give ten status events and eight
                ' record events.
                RaiseEvent StatusEvent("Sending to database: Invoice")
                ' The existence lookup runs only when at least one of these three conditions
                ' holds. Otherwise no query is made and objResultScalar is left as it was. With
                ' its starting value of 0, that sends the invoice to the insert branch. Or is used
                ' rather than OrElse, so all three conditions are evaluated every time. In VB a
                ' Nothing string compares equal to "", so gAppendData counts as empty when it was
                ' never set.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    'This code is for MySQL
                    sqlSelect = "SELECT COUNT(*) FROM invoice WHERE TxnID = @TxnID"

                    ' TxnID is passed as a parameter, so its text is never spliced into the SQL.
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number, 0
                    ' when no row matches, rather than Nothing.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlSelect, oConnMySQL)
                    ' The lookup matches on TxnID alone, and no other column is compared. When an
                    ' invoice arrives with an empty TxnID, the query still runs and counts stored
                    ' rows whose TxnID equals the empty string. That count decides the branch
                    ' exactly as it would for any other ID. The parameter goes into a freshly
                    ' created command, so no value bound for an earlier invoice can carry over
                    ' into this lookup.
                    commandMySQL.Parameters.AddWithValue("@TxnID", entity.TxnID)
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' count itself, boxed as an Object. It stays in objResultScalar until the next
                    ' lookup. A result of 0 sends the invoice to the insert branch, and 1 means
                    ' one stored row already carries this TxnID. A result of 2 or more can arise
                    ' only when the invoice table holds repeated TxnIDs.
                    objResultScalar = commandMySQL.ExecuteScalar()
                End If
                ' objResultScalar is an Object, so this comparison is late bound on the boxed
                ' numeric result. Any count above 0 leads to the UPDATE. If several rows share the
                ' TxnID, the WHERE clause below updates all of them.
                If objResultScalar > 0 Then
                    '-----Update table
                    'This code is for MySQL
                    sqlStatement = "UPDATE invoice" + " Set "
                    ' A fresh command is built for each statement. AddWithValue types each
                    ' parameter from its .NET value. That is why dates, numbers and flags are
                    ' converted to DateTime, Int32, Decimal or Boolean before being added rather
                    ' than passed as text.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    ' The new command is created with no connection and no text. Parameters are
                    ' collected while the SET list is built. The connection and the finished SQL
                    ' are attached only after the last clause is appended, just before execution.
                    ' This assignment replaces the lookup command held in commandMySQL, so from
                    ' here on that variable refers only to the write command.
                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the only SET clause written without a leading comma, and
                        ' every later clause brings its own comma. This clause therefore has to
                        ' stay first in the SET list, and any clause added later must start with a
                        ' comma. In VB a Nothing string compares equal to "", so an unset property
                        ' is treated as empty here and in every similar test below.
                        If entity.TimeCreated <> "" Then
                            ' Convert.ToDateTime also follows the current thread culture, so the
                            ' same text can give different dates under different regional
                            ' settings. Text that does not parse throws FormatException, which the
                            ' Catch below logs before moving to the next invoice.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(entity.TimeCreated))
                            ' The placeholder after the equals sign must match the parameter name
                            ' added just above, including the @ prefix, while the name on the left
                            ' is the table's column. At this point the text reads "UPDATE invoice
                            ' Set TimeCreated =@TimeCreated". If the two placeholders disagreed,
                            ' the statement would carry a placeholder with no value. Execution
                            ' would then throw, and the Catch would log this invoice and move on.
                            sqlStatement = sqlStatement + "TimeCreated =@TimeCreated"
                        End If
                        If entity.TimeModified <> "" Then
                            ' An empty TimeModified is left out of the SET list, so the stored
                            ' modification time stays as it was. The same property is parsed
                            ' again, without this guard, by the LSData step further down when
                            ' gSetLSDataQBAddedQBUpdated is on.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(entity.TimeModified))
                            sqlStatement = sqlStatement + ",TimeModified=@TimeModified"
                        End If
                        If entity.EditSequence <> "" Then
                            ' EditSequence is passed as text with no conversion. Unlike the
                            ' reference fields further down, it has no Else branch, so an empty
                            ' value keeps the stored EditSequence instead of clearing it. The
                            ' insert branch also leaves it out when blank, so neither branch of
                            ' this method ever writes NULL to this column.
                            .Parameters.AddWithValue("@EditSequence", entity.EditSequence)
                            sqlStatement = sqlStatement + ",EditSequence=@EditSequence"
                        End If
                        If entity.TxnNumber <> "" Then
                            ' Int32.Parse accepts only whole numbers within the Int32 range.
                            ' "12.0" throws FormatException, and anything above 2147483647 throws
                            ' OverflowException. Either way, the invoice is logged and skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(entity.TxnNumber))
                            ' TxnNumber is bound as an Int32, so formatting in the source text is
                            ' not kept. Int32.Parse allows surrounding spaces and a leading sign.
                            ' " 0042 " is written as 42, and "-3" as -3. An empty TxnNumber leaves
                            ' the stored number unchanged.
                            sqlStatement = sqlStatement + ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference and text fields are always part of the SET list. When the
                        ' value is empty the parameter is DBNull, so the column is set to SQL NULL
                        ' rather than left as it was. An update therefore clears values that have
                        ' gone blank at the source. This applies to every field below that has an
                        ' Else branch.
                        If entity.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", entity.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' This clause is appended outside the If, so it is present whatever the
                        ' value. The parameter added in either branch always matches this
                        ' placeholder.
                        sqlStatement = sqlStatement + ",CustomerRef_ListID=@CustomerRef_ListID"
                        ' The ListID and the FullName of a reference are tested separately. If the
                        ' source sends a customer ListID but no FullName, the update binds the
                        ' ListID text and DBNull, and it sets both columns. After that the two
                        ' columns can disagree about whether a customer is present, with the
                        ' ListID filled and CustomerRef_FullName NULL.
                        If entity.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", entity.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' An invoice with no class sends both ClassRef values empty. On update
                        ' both columns become NULL. The insert branch instead leaves both columns
                        ' out of the INSERT. So the same empty input ends as an explicit NULL on
                        ' an updated row and as the column default on a new one.
                        If entity.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", entity.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ClassRef_ListID=@ClassRef_ListID"
                        If entity.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", entity.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ClassRef_FullName=@ClassRef_FullName"
                        ' The emptiness test is an exact comparison with the empty string. A value
                        ' made only of spaces counts as present and is written as those spaces
                        ' rather than as NULL. Nothing here checks that the referenced account
                        ' exists, so the text is stored exactly as received.
                        If entity.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", entity.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If entity.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", entity.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        ' A template renamed at the source replaces the stored name in place on
                        ' the next update. A template removed at the source turns both TemplateRef
                        ' columns to NULL, since each of them is written on every update.
                        If entity.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", entity.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",TemplateRef_ListID=@TemplateRef_ListID"
                        If entity.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", entity.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' TxnDate follows the date rule. When it is empty it is left out of the
                        ' SET list and the stored date is kept, not nulled.
                        If entity.TxnDate <> "" Then
                            ' A date text with no time part converts to midnight of that day, so
                            ' the DateTime parameter carries a time of 00:00:00 alongside the
                            ' date. How much of that value the column keeps depends on the
                            ' column's type, not on this code.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(entity.TxnDate))
                            sqlStatement = sqlStatement + ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber stays text even when it looks numeric. A value such as "00123"
                        ' keeps its leading zeros, unlike TxnNumber above, which passes through
                        ' Int32.Parse and loses them. Its clause is always in the SET list, so a
                        ' reference number blanked at the source becomes NULL instead of keeping
                        ' the old number.
                        If entity.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", entity.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",RefNumber=@RefNumber"

                        ' The bill and ship address lines use the always-write pattern. An address
                        ' line removed at the source becomes NULL here on the next update, and the
                        ' other lines are overwritten in place.
                        If entity.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", entity.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Addr1=@BillAddress_Addr1"
                        ' For example, a bill address carrying only Addr1 and City sends those two
                        ' values and NULL for Addr2 to Addr5, State, PostalCode, Country and Note.
                        ' All ten bill-address columns are therefore rewritten on every update,
                        ' whatever was stored before.
                        If entity.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", entity.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Addr2=@BillAddress_Addr2"
                        If entity.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", entity.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Addr3=@BillAddress_Addr3"
                        If entity.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", entity.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Addr4=@BillAddress_Addr4"
                        If entity.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", entity.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Addr5=@BillAddress_Addr5"
                        If entity.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", entity.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_City=@BillAddress_City"
                        If entity.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", entity.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_State=@BillAddress_State"
                        ' The postal code is bound as a string, so codes with leading zeros,
                        ' letters or inner spaces keep their exact text, and nothing in this
                        ' method reformats or checks them. State and Country are stored the same
                        ' way, in whatever case or abbreviation the source uses.
                        If entity.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", entity.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If entity.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", entity.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Country=@BillAddress_Country"
                        If entity.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", entity.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",BillAddress_Note=@BillAddress_Note"
                        ' The ship address block repeats the bill address block column for column,
                        ' but the two are filled independently. A blank ship address nulls all ten
                        ' ship columns even when the bill address is complete. Nothing in this
                        ' method copies one address into the other.
                        If entity.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", entity.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If entity.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", entity.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If entity.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", entity.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If entity.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", entity.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If entity.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", entity.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If entity.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", entity.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_City=@ShipAddress_City"
                        If entity.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", entity.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_State=@ShipAddress_State"
                        If entity.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", entity.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If entity.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", entity.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Country=@ShipAddress_Country"
                        If entity.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", entity.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipAddress_Note=@ShipAddress_Note"
                        ' Convert.ToBoolean on a string accepts only "True" or "False", ignoring
                        ' case. Values such as "1", "0" or "yes" throw FormatException, which
                        ' aborts this invoice's write. An empty flag is left out, so the stored
                        ' flag is kept.
                        If entity.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(entity.IsPending))
                            sqlStatement = sqlStatement + ",IsPending=@IsPending"
                        End If
                        ' Flags are bound as Boolean values, not as the text "True" or "False".
                        ' IsPending and IsFinanceCharge are converted independently, each before
                        ' the statement runs. If either fails to convert, the exception ends this
                        ' invoice's write, so a valid value in the other flag is not written
                        ' either.
                        If entity.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(entity.IsFinanceCharge))
                            sqlStatement = sqlStatement + ",IsFinanceCharge=@IsFinanceCharge"
                        End If
                        ' PONumber is text that is written on every update and becomes NULL when
                        ' blank, while the flags just above are kept when blank. For example,
                        ' after one update with a blank PONumber and a blank IsPending, the
                        ' PONumber column is NULL and IsPending still holds its earlier value.
                        If entity.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", entity.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",PONumber=@PONumber"
                        ' TermsRef is another always-written pair. An invoice whose terms were
                        ' removed at the source gets NULL in both TermsRef columns. DueDate, just
                        ' below, is guarded and keeps the date stored earlier, so the row can end
                        ' up holding a due date with no terms.
                        If entity.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", entity.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",TermsRef_ListID=@TermsRef_ListID"
                        If entity.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", entity.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",TermsRef_FullName=@TermsRef_FullName"
                        If entity.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(entity.DueDate))
                            sqlStatement = sqlStatement + ",DueDate=@DueDate"
                        End If
                        ' SalesRepRef, and ShipMethodRef further down, follow the paired
                        ' always-write pattern. Counting each always-written clause in this
                        ' branch, every UPDATE sets at least 62 columns: the reference pairs,
                        ' RefNumber, PONumber, FOB, Memo, Other, the twenty address columns and
                        ' the fifteen custom fields. This holds even when most of them go to NULL.
                        If entity.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", entity.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        If entity.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", entity.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        ' FOB is plain text that becomes NULL when blank. ShipDate, just below,
                        ' keeps its stored value when blank. So after the same update a row can
                        ' have lost its FOB and still show its earlier ship date.
                        If entity.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", entity.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",FOB=@FOB"
                        If entity.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(entity.ShipDate))
                            sqlStatement = sqlStatement + ",ShipDate=@ShipDate"
                        End If
                        ' The ShipMethodRef columns are set on every update, even when the
                        ' incoming text equals what is stored. No comparison with the stored row
                        ' is made before writing.
                        If entity.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", entity.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If entity.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", entity.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' Convert.ToDecimal without a format provider parses with the current
                        ' thread culture. Under a culture whose decimal separator is a comma,
                        ' "1234.50" treats the dot as a group separator and becomes 123450 rather
                        ' than 1234.50, with no error raised. Subtotal is parsed with the
                        ' invariant culture, so dot-decimal text keeps its value. Text that does
                        ' not parse at all throws FormatException and the invoice is skipped.
                        If entity.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(entity.Subtotal, System.Globalization.CultureInfo.InvariantCulture))
                            sqlStatement = sqlStatement + ",Subtotal=@Subtotal"
                        End If
                        ' The tax item reference is written every time, while the tax amounts
                        ' below are written only when present. An update with a blank tax item and
                        ' no SalesTaxTotal therefore leaves the stored total beside NULL tax-item
                        ' columns.
                        If entity.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", entity.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If entity.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", entity.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        ' The percentage is stored as the number given, with no scaling. For
                        ' example, "7.5" is written as 7.5, not 0.075.
                        If entity.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(entity.SalesTaxPercentage))
                            sqlStatement = sqlStatement + ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        ' Under the en-US culture, "1,234.50" parses to 1234.50 because the comma
                        ' is accepted as a thousands separator. Convert.ToDecimal accepts no
                        ' currency symbol and no exponent. "$5.00" or "1E3" throws
                        ' FormatException, and the whole invoice is logged and skipped.
                        If entity.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(entity.SalesTaxTotal))
                            sqlStatement = sqlStatement + ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' AppliedAmount and BalanceRemaining are stored as sent and are not
                        ' derived from each other or from Subtotal. For example, an AppliedAmount
                        ' of 40 and a BalanceRemaining of 60 are written unchanged even when
                        ' Subtotal is 90.
                        If entity.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(entity.AppliedAmount))
                            sqlStatement = sqlStatement + ",AppliedAmount=@AppliedAmount"
                        End If
                        ' A negative text such as "-12.50" or "12.50-" parses without error,
                        ' because the number style used by Convert.ToDecimal accepts a leading or
                        ' a trailing sign. Either way the value is stored as -12.50.
                        If entity.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(entity.BalanceRemaining))
                            sqlStatement = sqlStatement + ",BalanceRemaining=@BalanceRemaining"
                        End If
                        ' The currency reference becomes NULL when blank, while ExchangeRate below
                        ' is guarded. A blank currency can therefore leave a previously stored
                        ' exchange rate beside NULL currency columns.
                        If entity.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", entity.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If entity.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", entity.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExchangeRate and BalRemainingInHomeCurrency follow the number rule. When
                        ' the source sends none, the stored values stay in place.
                        If entity.ExchangeRate <> "" Then
                            ' Only the empty string is skipped, so a rate of "0" is a real value
                            ' and is written as 0. Under en-US, "1.25" becomes 1.25. Text that
                            ' does not parse throws, and the invoice is not written.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(entity.ExchangeRate))
                            sqlStatement = sqlStatement + ",ExchangeRate=@ExchangeRate"
                        End If
                        If entity.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(entity.BalRemainingInHomeCurrency))
                            sqlStatement = sqlStatement + ",BalRemainingInHomeCurrency=@BalRemainingInHomeCurrency"
                        End If
                        ' Memo is passed as a parameter, so apostrophes, quotes and line breaks
                        ' reach the column unchanged with no escaping here. Because the value is
                        ' bound rather than spliced into the SQL, a memo containing SQL keywords
                        ' or a semicolon is also stored as plain text. A blank memo becomes NULL.
                        If entity.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", entity.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",Memo=@Memo"
                        If entity.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(entity.IsPaid))
                            sqlStatement = sqlStatement + ",IsPaid=@IsPaid"
                        End If
                        If entity.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", entity.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        If entity.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", entity.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        ' For example, a source that sends "true" for IsToBePrinted and nothing
                        ' for the other two flags adds only ",IsToBePrinted=@IsToBePrinted" to the
                        ' SET list. No clause is added for IsToBeEmailed or IsTaxIncluded, and
                        ' their stored values remain.
                        If entity.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(entity.IsToBePrinted))
                            sqlStatement = sqlStatement + ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If entity.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(entity.IsToBeEmailed))
                            sqlStatement = sqlStatement + ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If entity.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(entity.IsTaxIncluded))
                            sqlStatement = sqlStatement + ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer tax code reference is written on every update, whereas
                        ' IsTaxIncluded above is kept when blank. After a given update, these
                        ' columns and that flag may therefore reflect different states of the
                        ' source.
                        If entity.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", entity.CustSalesTaxCodeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        If entity.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", entity.CustSalesTaxCodeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        ' The discount amount and the discount date are guarded separately. An
                        ' invoice that sends an amount but no date updates the amount and keeps
                        ' whatever discount date was stored. The reverse holds as well.
                        If entity.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(entity.SuggestedDiscountAmount))
                            sqlStatement = sqlStatement + ",SuggestedDiscountAmount=@SuggestedDiscountAmount"
                        End If
                        If entity.SuggestedDiscountDate <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(entity.SuggestedDiscountDate))
                            sqlStatement = sqlStatement + ",SuggestedDiscountDate=@SuggestedDiscountDate"
                        End If

                        If entity.Other <> "" Then
                            .Parameters.AddWithValue("@Other", entity.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",Other=@Other"
                        ' ExternalGUID is written only when present, unlike the text fields around
                        ' it. An update in this method therefore never clears a stored value.
                        If entity.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", entity.ExternalGUID)
                            sqlStatement = sqlStatement + ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom fields are always part of the SET list and become
                        ' NULL when empty. Custom values removed at the source are cleared on
                        ' update.
                        If entity.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", entity.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField1=@CustomField1"

                        If entity.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", entity.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField2=@CustomField2"

                        If entity.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", entity.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField3=@CustomField3"

                        If entity.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", entity.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField4=@CustomField4"

                        If entity.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", entity.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField5=@CustomField5"

                        If entity.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", entity.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField6=@CustomField6"

                        If entity.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", entity.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField7=@CustomField7"

                        If entity.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", entity.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField8=@CustomField8"

                        If entity.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", entity.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField9=@CustomField9"

                        If entity.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", entity.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField10=@CustomField10"

                        If entity.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", entity.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField11=@CustomField11"

                        If entity.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", entity.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField12=@CustomField12"

                        If entity.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", entity.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField13=@CustomField13"

                        If entity.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", entity.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField14=@CustomField14"

                        If entity.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", entity.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlStatement = sqlStatement + ",CustomField15=@CustomField15"

                        ' UserData is written only when non-empty. Values already in the column
                        ' are kept when the incoming record carries none.
                        If entity.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", entity.UserData)
                            ' gSupportUserDataField is not consulted here. It only forces the
                            ' existence lookup above, and whether UserData is written depends
                            ' solely on whether the incoming value is empty. For example, an
                            ' invoice with a blank UserData and the flag on still runs the lookup
                            ' and takes the update branch if found, and it leaves the stored
                            ' UserData intact.
                            sqlStatement = sqlStatement + ",UserData=@UserData"
                        End If

                        ' With gSetLSDataQBAddedQBUpdated on, LSData is set from the two
                        ' timestamps. Equal creation and modification times give "QBAdded"; a
                        ' later modification time gives "QBUpdated". For example, created 10:00:00
                        ' and modified 10:00:00 gives QBAdded, while modified 10:05:00 gives
                        ' QBUpdated. If the modification time is earlier than the creation time,
                        ' no clause is added and the stored LSData stays as it was.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' These parses have no empty check, unlike the guarded date fields
                            ' above. With the flag on, an empty or unparsable TimeCreated or
                            ' TimeModified throws here, before the statement runs. Such an invoice
                            ' is then logged by the Catch and not written at all.
                            If DateTime.Parse(entity.TimeCreated) = DateTime.Parse(entity.TimeModified) Then
                                ' QBAdded and QBUpdated are fixed strings bound as text. Only one
                                ' branch of this If can run, so @LSData is added to the parameters
                                ' at most once and the SET list gains at most one LSData clause.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlStatement = sqlStatement + ",LSData=@LSData"
                            ElseIf DateTime.Parse(entity.TimeCreated) < DateTime.Parse(entity.TimeModified) Then
                                ' Equality is tested on the parsed DateTime values, not on the
                                ' text. Two timestamps written in different formats that name the
                                ' same moment therefore give QBAdded. DateTime.Parse uses the
                                ' current culture, as Convert.ToDateTime does above.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlStatement = sqlStatement + ",LSData=@LSData"
                            End If
                        End If
                        ' When TimeCreated is empty, the first clause appended starts with a
                        ' comma, for example ",TimeModified=@TimeModified", giving "UPDATE invoice
                        ' Set ,TimeModified=…". This Replace turns that into "UPDATE invoice Set
                        ' TimeModified=…". When TimeCreated is present, the pattern does not occur
                        ' and the text is unchanged. The match depends on the prefix being exactly
                        ' "UPDATE invoice" plus " Set ". CustomerRef_ListID and the other
                        ' always-written clauses are appended in every case, so the SET list is
                        ' never empty.
                        sqlStatement = sqlStatement.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")
                        'This code is for MySQL
                        If entity.TxnID <> "" Then
                            ' The WHERE parameter is added after every SET parameter. MySQL
                            ' Connector/NET binds placeholders by name, so the order in which
                            ' parameters enter the collection does not have to follow their order
                            ' in the text.
                            .Parameters.AddWithValue("@TxnID", entity.TxnID)
                            sqlStatement = sqlStatement + " WHERE TxnID=@TxnID"
                        End If
                        ' The connection is attached only now, once the text is complete.
                        ' CommandType.Text makes the driver send the string as a SQL statement
                        ' rather than treat it as the name of a stored procedure.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement
                    End With
                    ' No transaction or lock ties this statement to the earlier lookup. If the row
                    ' were removed after the lookup, the UPDATE would match nothing and still
                    ' finish without an exception.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' gRowsUpdated rises by one per invoice whatever ExecuteNonQuery reports, so
                    ' several rows sharing a TxnID still count once. It is not reset in this
                    ' method, so it carries across calls.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    '-----Insert new record
                    valueFields = ""
                    insertValues = ""
                    'This code is for MySQL
                    sqlStatement = "INSERT INTO invoice ( "
                    ' The insert uses its own new command, and each invoice takes exactly one
                    ' branch. This first loop therefore runs at most one write statement per
                    ' invoice, besides the lookup.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only entry without a leading comma, so it must stay first
                        ' in both lists. Each later entry brings its own comma.
                        If entity.TxnID <> "" Then
                            ' The invoice's TxnID is stored as a column value. The next run's
                            ' lookup finds this row by the same ID and takes the update branch
                            ' instead of inserting again.
                            .Parameters.AddWithValue("@TxnID", entity.TxnID)
                            valueFields = valueFields + "TxnID"
                            insertValues = insertValues + "@TxnID"
                        End If
                        If entity.TimeCreated <> "" Then
                            ' With TxnID and both timestamps set, the two lists read
                            ' "TxnID,TimeCreated,TimeModified" and
                            ' "@TxnID,@TimeCreated,@TimeModified" at this point. Each later field
                            ' extends both lists by one comma-separated entry.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(entity.TimeCreated))
                            valueFields = valueFields + ",TimeCreated"
                            insertValues = insertValues + ",@TimeCreated"
                        End If
                        If entity.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(entity.TimeModified))
                            valueFields = valueFields + ",TimeModified"
                            insertValues = insertValues + ",@TimeModified"
                        End If
                        If entity.EditSequence <> "" Then
                            ' EditSequence is stored on insert only when present. The update
                            ' branch also writes it only when present, so once a row has an
                            ' EditSequence, nothing in this method empties it.
                            .Parameters.AddWithValue("@EditSequence", entity.EditSequence)
                            valueFields = valueFields + ",EditSequence"
                            insertValues = insertValues + ",@EditSequence"
                        End If
                        If entity.TxnNumber <> "" Then
                            ' The same Int32.Parse rule applies on insert. The conversion happens
                            ' while the lists are built, so a TxnNumber outside the Int32 range
                            ' throws before the statement exists, and no partial row is written
                            ' for this invoice.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(entity.TxnNumber))
                            valueFields = valueFields + ",TxnNumber"
                            insertValues = insertValues + ",@TxnNumber"
                        End If
                        ' Unlike the update branch, an empty reference or text field is left out
                        ' of the column list instead of being sent as NULL. The new row then gets
                        ' the column's default.
                        If entity.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", entity.CustomerRef_ListID)
                            valueFields = valueFields + ",CustomerRef_ListID"
                            insertValues = insertValues + ",@CustomerRef_ListID"
                        End If
                        If entity.CustomerRef_FullName <> "" Then
                            ' Nothing here requires a customer. With both CustomerRef values
                            ' empty, the customer columns are simply absent from the INSERT and
                            ' the new row takes their defaults.
                            .Parameters.AddWithValue("@CustomerRef_FullName", entity.CustomerRef_FullName)
                            valueFields = valueFields + ",CustomerRef_FullName"
                            insertValues = insertValues + ",@CustomerRef_FullName"
                        End If
                        If entity.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", entity.ClassRef_ListID)
                            valueFields = valueFields + ",ClassRef_ListID"
                            insertValues = insertValues + ",@ClassRef_ListID"
                        End If
                        If entity.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", entity.ClassRef_FullName)
                            valueFields = valueFields + ",ClassRef_FullName"
                            insertValues = insertValues + ",@ClassRef_FullName"
                        End If
                        If entity.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", entity.ARAccountRef_ListID)
                            valueFields = valueFields + ",ARAccountRef_ListID"
                            insertValues = insertValues + ",@ARAccountRef_ListID"
                        End If
                        If entity.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", entity.ARAccountRef_FullName)
                            valueFields = valueFields + ",ARAccountRef_FullName"
                            insertValues = insertValues + ",@ARAccountRef_FullName"
                        End If
                        If entity.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", entity.TemplateRef_ListID)
                            valueFields = valueFields + ",TemplateRef_ListID"
                            insertValues = insertValues + ",@TemplateRef_ListID"
                        End If
                        If entity.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", entity.TemplateRef_FullName)
                            valueFields = valueFields + ",TemplateRef_FullName"
                            insertValues = insertValues + ",@TemplateRef_FullName"
                        End If
                        If entity.TxnDate <> "" Then
                            ' A new invoice without a TxnDate gets the column's default for that
                            ' column. The default is set by the table definition, not by this
                            ' code.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(entity.TxnDate))
                            valueFields = valueFields + ",TxnDate"
                            insertValues = insertValues + ",@TxnDate"
                        End If
                        If entity.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", entity.RefNumber)
                            valueFields = valueFields + ",RefNumber"
                            insertValues = insertValues + ",@RefNumber"
                        End If
                        If entity.BillAddress_Addr1 <> "" Then
                            ' Address lines on insert have no Else branch. A bill address with
                            ' only Addr1 and City contributes exactly two columns, and the other
                            ' eight bill-address columns take their defaults.
                            .Parameters.AddWithValue("@BillAddress_Addr1", entity.BillAddress_Addr1)
                            valueFields = valueFields + ",BillAddress_Addr1"
                            insertValues = insertValues + ",@BillAddress_Addr1"
                        End If
                        If entity.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", entity.BillAddress_Addr2)
                            valueFields = valueFields + ",BillAddress_Addr2"
                            insertValues = insertValues + ",@BillAddress_Addr2"
                        End If
                        If entity.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", entity.BillAddress_Addr3)
                            valueFields = valueFields + ",BillAddress_Addr3"
                            insertValues = insertValues + ",@BillAddress_Addr3"
                        End If
                        If entity.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", entity.BillAddress_Addr4)
                            valueFields = valueFields + ",BillAddress_Addr4"
                            insertValues = insertValues + ",@BillAddress_Addr4"
                        End If
                        If entity.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", entity.BillAddress_Addr5)
                            valueFields = valueFields + ",BillAddress_Addr5"
                            insertValues = insertValues + ",@BillAddress_Addr5"
                        End If
                        If entity.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", entity.BillAddress_City)
                            valueFields = valueFields + ",BillAddress_City"
                            insertValues = insertValues + ",@BillAddress_City"
                        End If
                        If entity.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", entity.BillAddress_State)
                            valueFields = valueFields + ",BillAddress_State"
                            insertValues = insertValues + ",@BillAddress_State"
                        End If
                        If entity.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", entity.BillAddress_PostalCode)
                            valueFields = valueFields + ",BillAddress_PostalCode"
                            insertValues = insertValues + ",@BillAddress_PostalCode"
                        End If
                        If entity.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", entity.BillAddress_Country)
                            valueFields = valueFields + ",BillAddress_Country"
                            insertValues = insertValues + ",@BillAddress_Country"
                        End If
                        If entity.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", entity.BillAddress_Note)
                            valueFields = valueFields + ",BillAddress_Note"
                            insertValues = insertValues + ",@BillAddress_Note"
                        End If
                        If entity.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", entity.ShipAddress_Addr1)
                            valueFields = valueFields + ",ShipAddress_Addr1"
                            insertValues = insertValues + ",@ShipAddress_Addr1"
                        End If
                        If entity.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", entity.ShipAddress_Addr2)
                            valueFields = valueFields + ",ShipAddress_Addr2"
                            insertValues = insertValues + ",@ShipAddress_Addr2"
                        End If
                        If entity.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", entity.ShipAddress_Addr3)
                            valueFields = valueFields + ",ShipAddress_Addr3"
                            insertValues = insertValues + ",@ShipAddress_Addr3"
                        End If
                        If entity.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", entity.ShipAddress_Addr4)
                            valueFields = valueFields + ",ShipAddress_Addr4"
                            insertValues = insertValues + ",@ShipAddress_Addr4"
                        End If
                        If entity.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", entity.ShipAddress_Addr5)
                            valueFields = valueFields + ",ShipAddress_Addr5"
                            insertValues = insertValues + ",@ShipAddress_Addr5"
                        End If
                        If entity.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", entity.ShipAddress_City)
                            valueFields = valueFields + ",ShipAddress_City"
                            insertValues = insertValues + ",@ShipAddress_City"
                        End If
                        If entity.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", entity.ShipAddress_State)
                            valueFields = valueFields + ",ShipAddress_State"
                            insertValues = insertValues + ",@ShipAddress_State"
                        End If
                        If entity.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", entity.ShipAddress_PostalCode)
                            valueFields = valueFields + ",ShipAddress_PostalCode"
                            insertValues = insertValues + ",@ShipAddress_PostalCode"
                        End If
                        If entity.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", entity.ShipAddress_Country)
                            valueFields = valueFields + ",ShipAddress_Country"
                            insertValues = insertValues + ",@ShipAddress_Country"
                        End If
                        If entity.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", entity.ShipAddress_Note)
                            valueFields = valueFields + ",ShipAddress_Note"
                            insertValues = insertValues + ",@ShipAddress_Note"
                        End If
                        ' Flags, amounts and dates are converted exactly as in the update branch.
                        ' The same culture rules and True/False-only parsing apply, and a value
                        ' that does not convert aborts the insert for this invoice.
                        If entity.IsPending <> "" Then
                            ' Flags left out of the INSERT take the column default. A new invoice
                            ' whose source sent no IsPending text does not get False from this
                            ' code; it gets whatever the table defines.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(entity.IsPending))
                            valueFields = valueFields + ",IsPending"
                            insertValues = insertValues + ",@IsPending"
                        End If
                        If entity.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(entity.IsFinanceCharge))
                            valueFields = valueFields + ",IsFinanceCharge"
                            insertValues = insertValues + ",@IsFinanceCharge"
                        End If
                        If entity.PONumber <> "" Then
                            ' A blank PONumber is left out here, whereas the update branch sends
                            ' NULL for it. The same blank input therefore ends as the column
                            ' default on a new row and as NULL on an updated one. The two results
                            ' match only when that default is NULL.
                            .Parameters.AddWithValue("@PONumber", entity.PONumber)
                            valueFields = valueFields + ",PONumber"
                            insertValues = insertValues + ",@PONumber"
                        End If
                        If entity.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", entity.TermsRef_ListID)
                            valueFields = valueFields + ",TermsRef_ListID"
                            insertValues = insertValues + ",@TermsRef_ListID"
                        End If
                        If entity.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", entity.TermsRef_FullName)
                            valueFields = valueFields + ",TermsRef_FullName"
                            insertValues = insertValues + ",@TermsRef_FullName"
                        End If
                        If entity.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(entity.DueDate))
                            valueFields = valueFields + ",DueDate"
                            insertValues = insertValues + ",@DueDate"
                        End If
                        If entity.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", entity.SalesRepRef_ListID)
                            valueFields = valueFields + ",SalesRepRef_ListID"
                            insertValues = insertValues + ",@SalesRepRef_ListID"
                        End If
                        If entity.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", entity.SalesRepRef_FullName)
                            valueFields = valueFields + ",SalesRepRef_FullName"
                            insertValues = insertValues + ",@SalesRepRef_FullName"
                        End If
                        If entity.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", entity.FOB)
                            valueFields = valueFields + ",FOB"
                            insertValues = insertValues + ",@FOB"
                        End If
                        If entity.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(entity.ShipDate))
                            valueFields = valueFields + ",ShipDate"
                            insertValues = insertValues + ",@ShipDate"
                        End If
                        If entity.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", entity.ShipMethodRef_ListID)
                            valueFields = valueFields + ",ShipMethodRef_ListID"
                            insertValues = insertValues + ",@ShipMethodRef_ListID"
                        End If
                        If entity.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", entity.ShipMethodRef_FullName)
                            valueFields = valueFields + ",ShipMethodRef_FullName"
                            insertValues = insertValues + ",@ShipMethodRef_FullName"
                        End If
                        If entity.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(entity.Subtotal))
                            valueFields = valueFields + ",Subtotal"
                            insertValues = insertValues + ",@Subtotal"
                        End If
                        If entity.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", entity.ItemSalesTaxRef_ListID)
                            valueFields = valueFields + ",ItemSalesTaxRef_ListID"
                            insertValues = insertValues + ",@ItemSalesTaxRef_ListID"
                        End If
                        If entity.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", entity.ItemSalesTaxRef_FullName)
                            valueFields = valueFields + ",ItemSalesTaxRef_FullName"
                            insertValues = insertValues + ",@ItemSalesTaxRef_FullName"
                        End If
                        If entity.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(entity.SalesTaxPercentage))
                            valueFields = valueFields + ",SalesTaxPercentage"
                            insertValues = insertValues + ",@SalesTaxPercentage"
                        End If
                        If entity.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(entity.SalesTaxTotal))
                            valueFields = valueFields + ",SalesTaxTotal"
                            insertValues = insertValues + ",@SalesTaxTotal"
                        End If
                        If entity.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(entity.AppliedAmount))
                            valueFields = valueFields + ",AppliedAmount"
                            insertValues = insertValues + ",@AppliedAmount"
                        End If
                        If entity.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(entity.BalanceRemaining))
                            valueFields = valueFields + ",BalanceRemaining"
                            insertValues = insertValues + ",@BalanceRemaining"
                        End If
                        If entity.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", entity.CurrencyRef_ListID)
                            valueFields = valueFields + ",CurrencyRef_ListID"
                            insertValues = insertValues + ",@CurrencyRef_ListID"
                        End If
                        If entity.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", entity.CurrencyRef_FullName)
                            valueFields = valueFields + ",CurrencyRef_FullName"
                            insertValues = insertValues + ",@CurrencyRef_FullName"
                        End If
                        If entity.ExchangeRate <> "" Then
                            ' ExchangeRate and BalRemainingInHomeCurrency are each optional on
                            ' insert. An invoice that sends neither gets the column defaults for
                            ' both, and sending one does not make the other required.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(entity.ExchangeRate))
                            valueFields = valueFields + ",ExchangeRate"
                            insertValues = insertValues + ",@ExchangeRate"
                        End If
                        If entity.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(entity.BalRemainingInHomeCurrency))
                            valueFields = valueFields + ",BalRemainingInHomeCurrency"
                            insertValues = insertValues + ",@BalRemainingInHomeCurrency"
                        End If
                        If entity.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", entity.Memo)
                            valueFields = valueFields + ",Memo"
                            insertValues = insertValues + ",@Memo"
                        End If
                        If entity.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(entity.IsPaid))
                            valueFields = valueFields + ",IsPaid"
                            insertValues = insertValues + ",@IsPaid"
                        End If
                        If entity.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", entity.CustomerMsgRef_ListID)
                            valueFields = valueFields + ",CustomerMsgRef_ListID"
                            insertValues = insertValues + ",@CustomerMsgRef_ListID"
                        End If
                        If entity.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", entity.CustomerMsgRef_FullName)
                            valueFields = valueFields + ",CustomerMsgRef_FullName"
                            insertValues = insertValues + ",@CustomerMsgRef_FullName"
                        End If
                        If entity.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(entity.IsToBePrinted))
                            valueFields = valueFields + ",IsToBePrinted"
                            insertValues = insertValues + ",@IsToBePrinted"
                        End If
                        If entity.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(entity.IsToBeEmailed))
                            valueFields = valueFields + ",IsToBeEmailed"
                            insertValues = insertValues + ",@IsToBeEmailed"
                        End If
                        If entity.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(entity.IsTaxIncluded))
                            valueFields = valueFields + ",IsTaxIncluded"
                            insertValues = insertValues + ",@IsTaxIncluded"
                        End If
                        If entity.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", entity.CustSalesTaxCodeRef_ListID)
                            valueFields = valueFields + ",CustSalesTaxCodeRef_ListID"
                            insertValues = insertValues + ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If entity.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", entity.CustSalesTaxCodeRef_FullName)
                            valueFields = valueFields + ",CustSalesTaxCodeRef_FullName"
                            insertValues = insertValues + ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If entity.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(entity.SuggestedDiscountAmount))
                            valueFields = valueFields + ",SuggestedDiscountAmount"
                            insertValues = insertValues + ",@SuggestedDiscountAmount"
                        End If
                        If entity.SuggestedDiscountDate <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(entity.SuggestedDiscountDate))
                            valueFields = valueFields + ",SuggestedDiscountDate"
                            insertValues = insertValues + ",@SuggestedDiscountDate"
                        End If
                        If entity.Other <> "" Then
                            .Parameters.AddWithValue("@Other", entity.Other)
                            valueFields = valueFields + ",Other"
                            insertValues = insertValues + ",@Other"
                        End If
                        If entity.ExternalGUID <> "" Then
                            ' ExternalGUID is stored only when present in this branch too. In
                            ' neither branch does a blank ExternalGUID produce an explicit NULL.
                            .Parameters.AddWithValue("@ExternalGUID", entity.ExternalGUID)
                            valueFields = valueFields + ",ExternalGUID"
                            insertValues = insertValues + ",@ExternalGUID"
                        End If
                        ' The custom fields are the exception in this branch. They are always
                        ' listed and get NULL when empty, so all fifteen appear in every insert
                        ' whatever the input.
                        If entity.CustomField1 <> "" Then
                            ' All fifteen custom placeholders are always listed. Every invoice
                            ' INSERT therefore names at least fifteen columns and carries at least
                            ' fifteen parameters, even when the source sent no custom data at all.
                            .Parameters.AddWithValue("@CustomField1", entity.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField1"
                        insertValues = insertValues + ",@CustomField1"
                        If entity.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", entity.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField2"
                        insertValues = insertValues + ",@CustomField2"
                        If entity.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", entity.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField3"
                        insertValues = insertValues + ",@CustomField3"
                        If entity.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", entity.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField4"
                        insertValues = insertValues + ",@CustomField4"
                        If entity.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", entity.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField5"
                        insertValues = insertValues + ",@CustomField5"
                        If entity.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", entity.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField6"
                        insertValues = insertValues + ",@CustomField6"
                        If entity.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", entity.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField7"
                        insertValues = insertValues + ",@CustomField7"
                        If entity.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", entity.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField8"
                        insertValues = insertValues + ",@CustomField8"
                        If entity.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", entity.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField9"
                        insertValues = insertValues + ",@CustomField9"
                        If entity.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", entity.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField10"
                        insertValues = insertValues + ",@CustomField10"
                        If entity.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", entity.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField11"
                        insertValues = insertValues + ",@CustomField11"
                        If entity.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", entity.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField12"
                        insertValues = insertValues + ",@CustomField12"
                        If entity.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", entity.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField13"
                        insertValues = insertValues + ",@CustomField13"
                        If entity.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", entity.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField14"
                        insertValues = insertValues + ",@CustomField14"
                        If entity.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", entity.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        valueFields = valueFields + ",CustomField15"
                        insertValues = insertValues + ",@CustomField15"
                        If entity.UserData <> "" Then
                            ' On insert a blank UserData is left out, so a new row gets the column
                            ' default for it rather than an explicit NULL. This holds whichever
                            ' way gSupportUserDataField is set.
                            .Parameters.AddWithValue("@UserData", entity.UserData)
                            valueFields = valueFields + ",UserData"
                            insertValues = insertValues + ",@UserData"
                        End If
                        ' This is the same LSData rule as in the update branch. With the flag on,
                        ' an empty or unparsable TimeCreated or TimeModified throws here and the
                        ' invoice is not inserted. When modification precedes creation, LSData is
                        ' left out and takes its default.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If DateTime.Parse(entity.TimeCreated) = DateTime.Parse(entity.TimeModified) Then
                                ' A newly inserted invoice whose timestamps differ is marked
                                ' QBUpdated, even though this is its first write here. The label
                                ' reflects the two source timestamps, not whether this branch
                                ' inserted or updated the row.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                valueFields = valueFields + ",LSData"
                                insertValues = insertValues + ",@LSData"
                            ElseIf DateTime.Parse(entity.TimeCreated) < DateTime.Parse(entity.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                valueFields = valueFields + ",LSData"
                                insertValues = insertValues + ",@LSData"
                            End If
                        End If
                        ' For example, with only TxnID and TimeCreated set among the optional
                        ' fields, this gives "INSERT INTO invoice (
                        ' TxnID,TimeCreated,CustomField1,…,CustomField15 ) VALUES (
                        ' @TxnID,@TimeCreated,@CustomField1,…,@CustomField15 )".
                        sqlStatement = sqlStatement + valueFields + " ) VALUES ( " + insertValues + " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStatement
                    End With
                    ' The insert is a single statement. Either the whole invoice row is written,
                    ' or, when MySQL rejects it, nothing is written for this invoice and the Catch
                    ' logs the error.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' gRowsAdded is a global and is not reset here. Together with gRowsUpdated it
                    ' drives the progress count below.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress reports invoices written so far against gtotalRecord. For example, 3
                ' updated and 2 added out of 10 gives RecordEvent(5, 10). An invoice that fails
                ' does not raise it and is not counted.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' Only invoices whose row was written reach this point. The children of failed
                ' invoices are therefore left out of these totals.
                linkedTxnCount = linkedTxnCount + entity.linkedTxnList.Count
                invoiceLineRetCount = invoiceLineRetCount + entity.invoiceLineRetList.Count
                invoiceLineGroupRetCount = invoiceLineGroupRetCount + entity.invoiceLineGroupRetList.Count
            Catch ex As Exception
                ' Any failure for this invoice ends up here, from a value that does not convert to
                ' the statement itself. The error is logged with the TxnID and recorded through
                ' NewError. Continue For moves on, so one bad invoice does not stop the rest of
                ' the batch.
                glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" + entity.TxnID + ". " + ex.Message, gMyName, False)
                ' NewError receives the table name and the exception message but not the TxnID.
                ' Only the log entry written just before it identifies the invoice that failed.
                NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "")
                Continue For
            End Try
        Next
        ' Child rows are written only when gSupportSubTablesPopulate is set, and only after every
        ' parent row has been attempted. Each child table gets its own pass over the whole list,
        ' which also includes invoices whose parent write failed above.
        If gSupportSubTablesPopulate = True Then

            ' This pass walks the list again from the start, in list order. For each child table,
            ' the rows are therefore written invoice by invoice in the order the invoices were
            ' supplied.
            For Each entity As Invoice In _invoiceList
                ' The delete below runs only when the invoice has at least one linked transaction.
                ' An invoice whose list is now empty keeps whatever linkedtxnret rows are already
                ' stored for it.
                If entity.linkedTxnList.Count > 0 Then
                    Try
                        ' Cancellation is checked before the delete. A cancel therefore takes
                        ' effect between invoices, never between an invoice's delete and the
                        ' inserts that follow it.
                        If gCancel = True Then
                            ' A cancel seen in this pass leaves every parent row already written
                            ' in place, along with the linked transactions of earlier invoices.
                            ' The line and group passes do not start.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete existing linked transactions for this parent record
                        DeleteChildRecordFromDB("linkedtxnret", entity.TxnID)
                        ' ChildTableEvent names the child table being filled. The empty name
                        ' raised after the loop marks the end of that table for this invoice.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' The status text is raised once per invoice that has linked transactions.
                        ' Invoices with an empty list raise nothing in this pass.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' enumCounter restarts at zero for each invoice, while linkedTxnCount
                        ' covers the whole batch. With 3 linked transactions on the first invoice
                        ' and 2 on the second, the events carry (1,5), (2,5), (3,5) and then
                        ' (1,5), (2,5).
                        Dim enumCounter As Long = 0
                        ' The old rows are removed before the new ones go in, and the two steps
                        ' are not joined in a transaction. If an insert below throws, the deleted
                        ' rows stay deleted, and only the rows inserted before the failure remain
                        ' for this invoice.
                        For Each enumChildEntity As LinkedTxn In entity.linkedTxnList
                            enumCounter = enumCounter + 1
                            ' The event is raised before the row is built. The position it reports
                            ' therefore includes a row that may then fail to convert or insert.
                            RaiseEvent ChildRecordEvent(enumCounter, linkedTxnCount)
                            '--Update child table
                            'This code is for MySQL
                            valueFields = ""
                            insertValues = ""
                            ' Each linked transaction gets its own INSERT with freshly emptied
                            ' lists, so a column present for one row is not carried into the next.
                            sqlStatement = "INSERT INTO linkedtxnret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()
                                ' This uses the same two-list scheme as the invoice insert: TxnID
                                ' carries no leading comma and must stay first, and empty fields
                                ' are left out. This TxnID is the linked transaction's own ID. The
                                ' row is tied to its invoice through PARENT_IDKEY.
                                If enumChildEntity.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", enumChildEntity.TxnID)
                                    valueFields = valueFields + "TxnID"
                                    insertValues = insertValues + "@TxnID"
                                End If
                                ' TxnType and LinkType below are stored as the text received, with
                                ' no mapping or validation. Whatever names the source sends end up
                                ' in these columns.
                                If enumChildEntity.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", enumChildEntity.TxnType)
                                    valueFields = valueFields + ",TxnType"
                                    insertValues = insertValues + ",@TxnType"
                                End If
                                ' A linked transaction's TxnDate is stored as sent, parsed with
                                ' the current culture. It is not compared with the invoice's own
                                ' TxnDate.
                                If enumChildEntity.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(enumChildEntity.TxnDate))
                                    valueFields = valueFields + ",TxnDate"
                                    insertValues = insertValues + ",@TxnDate"
                                End If
                                ' RefNumber of a linked transaction is text, so a value such as
                                ' "INV-0012" or "0012" is kept character for character.
                                If enumChildEntity.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", enumChildEntity.RefNumber)
                                    valueFields = valueFields + ",RefNumber"
                                    insertValues = insertValues + ",@RefNumber"
                                End If
                                If enumChildEntity.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", enumChildEntity.LinkType)
                                    valueFields = valueFields + ",LinkType"
                                    insertValues = insertValues + ",@LinkType"
                                End If
                                If enumChildEntity.Amount <> "" Then
                                    ' Amount is the one numeric column in this table. Without a
                                    ' format provider, "-25.00" is stored as -25. Under en-US,
                                    ' "25,00" is read with the comma as a thousands separator and
                                    ' becomes 2500.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(enumChildEntity.Amount))
                                    valueFields = valueFields + ",Amount"
                                    insertValues = insertValues + ",@Amount"
                                End If
                                'Add field for storing the parent's IDKEY
                                If enumChildEntity.PARENT_IDKEY <> "" Then
                                    ' When PARENT_IDKEY is empty, the row is stored without it and
                                    ' carries no reference to its invoice in this column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", enumChildEntity.PARENT_IDKEY)
                                    ' PARENT_IDKEY comes from the child entity as supplied. This
                                    ' method does not copy the invoice's TxnID into it, so the
                                    ' link to the invoice depends entirely on the value the entity
                                    ' already holds.
                                    valueFields = valueFields + ",PARENT_IDKEY"
                                    insertValues = insertValues + ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset sequence number, and any other value,
                                ' including 0, is written. It is passed as a string parameter, not
                                ' as a number.
                                If enumChildEntity.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", enumChildEntity.SeqNum.ToString())
                                    valueFields = valueFields + ",SeqNum"
                                    insertValues = insertValues + ",@SeqNum"
                                End If
                                ' For a linked transaction with TxnID, TxnType and Amount set and
                                ' SeqNum 0, the text becomes "INSERT INTO linkedtxnret (
                                ' TxnID,TxnType,Amount,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@Amount,@SeqNum )". This table has no custom
                                ' fields, so its statements can be this short.
                                sqlStatement = sqlStatement + valueFields + " ) VALUES ( " + insertValues + " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStatement
                            End With
                            ' Each child row is its own statement. A failure here stops the
                            ' remaining linked transactions of this invoice but not those of later
                            ' invoices.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next

                        ' The empty-name event is raised only after every linked transaction of
                        ' this invoice has been inserted. When one throws, control jumps to the
                        ' Catch and this closing event is not raised for the invoice.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log text is the same in all three child passes. An entry names the
                        ' invoice's TxnID but not which child table or which child row failed.
                        glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" + entity.TxnID + ". " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "")
                        Continue For
                    End Try
                End If
            Next

            ' The invoice line pass starts only after the linked transaction pass has finished for
            ' every invoice. A cancel here leaves all linked transactions written and the lines
            ' and groups of the remaining invoices untouched.
            For Each entity As Invoice In _invoiceList
                ' An invoice with no lines skips both the delete and the inserts, so its stored
                ' invoicelineret rows stay as they were.
                If entity.invoiceLineRetList.Count > 0 Then
                    Try
                        ' Invoices with no lines skip this check entirely. In this pass a cancel
                        ' is noticed only at the next invoice that has lines.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete existing invoice lines for this parent record
                        DeleteChildRecordFromDB("invoicelineret", entity.TxnID)
                        ' ChildTableEvent is raised after the delete call and before the inserts.
                        ' A listener is told of the table only once the call for the invoice's old
                        ' lines has returned.
                        RaiseEvent ChildTableEvent("InvoiceLineRet")
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")
                        ' The counter again restarts per invoice against a total for the whole
                        ' batch. Two written invoices with 4 and 6 direct lines report (1,10) to
                        ' (4,10) and then (1,10) to (6,10).
                        Dim enumCounter As Long = 0
                        For Each enumChildEntity As InvoiceLineRet In entity.invoiceLineRetList
                            enumCounter = enumCounter + 1
                            RaiseEvent ChildRecordEvent(enumCounter, invoiceLineRetCount)
                            '--Update child table
                            'This code is for MySQL
                            valueFields = ""
                            insertValues = ""
                            sqlStatement = "INSERT INTO invoicelineret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID is the only entry without a leading comma, so it must
                                ' stay first in both lists.
                                If enumChildEntity.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", enumChildEntity.TxnLineID)
                                    valueFields = valueFields + "TxnLineID"
                                    insertValues = insertValues + "@TxnLineID"
                                End If
                                ' ItemRef_ListID and ItemRef_FullName are each inserted only when
                                ' present. A line carrying just a description and an amount, with
                                ' no item reference, still produces a row.
                                If enumChildEntity.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", enumChildEntity.ItemRef_ListID)
                                    valueFields = valueFields + ",ItemRef_ListID"
                                    insertValues = insertValues + ",@ItemRef_ListID"
                                End If
                                If enumChildEntity.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", enumChildEntity.ItemRef_FullName)
                                    valueFields = valueFields + ",ItemRef_FullName"
                                    insertValues = insertValues + ",@ItemRef_FullName"
                                End If
                                If enumChildEntity.Desc <> "" Then
                                    ' The property is Desc, but the column and parameter are
                                    ' Description. DESC is a reserved word in MySQL and would need
                                    ' quoting as a column name.
                                    .Parameters.AddWithValue("@Description", enumChildEntity.Desc)
                                    valueFields = valueFields + ",Description"
                                    insertValues = insertValues + ",@Description"
                                End If
                                If enumChildEntity.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount go through
                                    ' Convert.ToDecimal. They are subject to the same culture rule
                                    ' as the invoice amounts.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(enumChildEntity.Quantity))
                                    valueFields = valueFields + ",Quantity"
                                    insertValues = insertValues + ",@Quantity"
                                End If
                                ' UnitOfMeasure is stored as text and is not used to convert
                                ' Quantity, which is written as the number given.
                                If enumChildEntity.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", enumChildEntity.UnitOfMeasure)
                                    valueFields = valueFields + ",UnitOfMeasure"
                                    insertValues = insertValues + ",@UnitOfMeasure"
                                End If
                                ' Each column of the OverrideUOMSetRef pair is left out on its own
                                ' when blank, as with the other reference pairs on a line.
                                If enumChildEntity.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", enumChildEntity.OverrideUOMSetRef_ListID)
                                    valueFields = valueFields + ",OverrideUOMSetRef_ListID"
                                    insertValues = insertValues + ",@OverrideUOMSetRef_ListID"
                                End If
                                If enumChildEntity.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", enumChildEntity.OverrideUOMSetRef_FullName)
                                    valueFields = valueFields + ",OverrideUOMSetRef_FullName"
                                    insertValues = insertValues + ",@OverrideUOMSetRef_FullName"
                                End If
                                If enumChildEntity.Rate <> "" Then
                                    ' Rate and RatePercent are optional and independent, so a line
                                    ' can carry either, both or neither. For example, Rate "19.99"
                                    ' with no RatePercent inserts only Rate, and RatePercent takes
                                    ' the column default.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(enumChildEntity.Rate))
                                    valueFields = valueFields + ",Rate"
                                    insertValues = insertValues + ",@Rate"
                                End If
                                If enumChildEntity.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(enumChildEntity.RatePercent))
                                    valueFields = valueFields + ",RatePercent"
                                    insertValues = insertValues + ",@RatePercent"
                                End If
                                ' A line's ClassRef is stored independently of the invoice's
                                ' ClassRef. Nothing here fills a blank line class from the
                                ' invoice.
                                If enumChildEntity.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", enumChildEntity.ClassRef_ListID)
                                    valueFields = valueFields + ",ClassRef_ListID"
                                    insertValues = insertValues + ",@ClassRef_ListID"
                                End If
                                If enumChildEntity.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", enumChildEntity.ClassRef_FullName)
                                    valueFields = valueFields + ",ClassRef_FullName"
                                    insertValues = insertValues + ",@ClassRef_FullName"
                                End If
                                If enumChildEntity.Amount <> "" Then
                                    ' Amount is stored as sent and is not checked against Quantity
                                    ' times Rate. A line with Quantity 2, Rate 5 and Amount 12 is
                                    ' written with all three values unchanged.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(enumChildEntity.Amount))
                                    valueFields = valueFields + ",Amount"
                                    insertValues = insertValues + ",@Amount"
                                End If
                                If enumChildEntity.TaxAmount <> "" Then
                                    ' A blank TaxAmount is left out rather than written as zero,
                                    ' so a new line row without it takes the column default.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(enumChildEntity.TaxAmount))
                                    valueFields = valueFields + ",TaxAmount"
                                    insertValues = insertValues + ",@TaxAmount"
                                End If
                                If enumChildEntity.InvSiteRef_ListID <> "" Then
                                    ' The InvSiteRef and InvSiteLocRef pairs are four separate
                                    ' optional columns, and any subset of them may be present on a
                                    ' given line.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", enumChildEntity.InvSiteRef_ListID)
                                    valueFields = valueFields + ",InvSiteRef_ListID"
                                    insertValues = insertValues + ",@InvSiteRef_ListID"
                                End If
                                If enumChildEntity.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", enumChildEntity.InvSiteRef_FullName)
                                    valueFields = valueFields + ",InvSiteRef_FullName"
                                    insertValues = insertValues + ",@InvSiteRef_FullName"
                                End If
                                If enumChildEntity.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", enumChildEntity.InvSiteLocRef_ListID)
                                    valueFields = valueFields + ",InvSiteLocRef_ListID"
                                    insertValues = insertValues + ",@InvSiteLocRef_ListID"
                                End If
                                If enumChildEntity.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", enumChildEntity.InvSiteLocRef_FullName)
                                    valueFields = valueFields + ",InvSiteLocRef_FullName"
                                    insertValues = insertValues + ",@InvSiteLocRef_FullName"
                                End If
                                If enumChildEntity.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are text parameters, so values
                                    ' such as "000123" keep their leading zeros and exact
                                    ' spelling.
                                    .Parameters.AddWithValue("@SerialNumber", enumChildEntity.SerialNumber)
                                    valueFields = valueFields + ",SerialNumber"
                                    insertValues = insertValues + ",@SerialNumber"
                                End If
                                If enumChildEntity.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", enumChildEntity.LotNumber)
                                    valueFields = valueFields + ",LotNumber"
                                    insertValues = insertValues + ",@LotNumber"
                                End If
                                If enumChildEntity.ServiceDate <> "" Then
                                    ' ServiceDate is parsed with the current culture like the
                                    ' invoice dates. It is left out when empty, and a new row then
                                    ' takes the column default.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(enumChildEntity.ServiceDate))
                                    valueFields = valueFields + ",ServiceDate"
                                    insertValues = insertValues + ",@ServiceDate"
                                End If
                                If enumChildEntity.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's SalesTaxCodeRef and its IsTaxable flag below are
                                    ' written as received, without being compared. A row may
                                    ' therefore hold a tax code and a flag that disagree.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", enumChildEntity.SalesTaxCodeRef_ListID)
                                    valueFields = valueFields + ",SalesTaxCodeRef_ListID"
                                    insertValues = insertValues + ",@SalesTaxCodeRef_ListID"
                                End If
                                If enumChildEntity.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", enumChildEntity.SalesTaxCodeRef_FullName)
                                    valueFields = valueFields + ",SalesTaxCodeRef_FullName"
                                    insertValues = insertValues + ",@SalesTaxCodeRef_FullName"
                                End If
                                If enumChildEntity.IsTaxable <> "" Then
                                    ' IsTaxable accepts only "True" or "False", ignoring case.
                                    ' Anything else throws and ends this invoice's line pass.
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(enumChildEntity.IsTaxable))
                                    valueFields = valueFields + ",IsTaxable"
                                    insertValues = insertValues + ",@IsTaxable"
                                End If
                                If enumChildEntity.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", enumChildEntity.Other1)
                                    valueFields = valueFields + ",Other1"
                                    insertValues = insertValues + ",@Other1"
                                End If
                                If enumChildEntity.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", enumChildEntity.Other2)
                                    valueFields = valueFields + ",Other2"
                                    insertValues = insertValues + ",@Other2"
                                End If
                                If enumChildEntity.LinkToTxn_TxnID <> "" Then
                                    ' LinkToTxn_TxnID and LinkToTxn_TxnLineID are copied as text.
                                    ' This code does not check that the referenced transaction or
                                    ' line exists in any table.
                                    .Parameters.AddWithValue("@LinkToTxn_TxnID", enumChildEntity.LinkToTxn_TxnID)
                                    valueFields = valueFields + ",LinkToTxn_TxnID"
                                    insertValues = insertValues + ",@LinkToTxn_TxnID"
                                End If
                                If enumChildEntity.LinkToTxn_TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnLineID", enumChildEntity.LinkToTxn_TxnLineID)
                                    valueFields = valueFields + ",LinkToTxn_TxnLineID"
                                    insertValues = insertValues + ",@LinkToTxn_TxnLineID"
                                End If
                                ' The line custom fields are always listed, as NULL when empty, so
                                ' every line insert names all fifteen.
                                If enumChildEntity.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", enumChildEntity.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField1"
                                insertValues = insertValues + ",@CustomField1"
                                If enumChildEntity.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", enumChildEntity.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField2"
                                insertValues = insertValues + ",@CustomField2"
                                If enumChildEntity.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", enumChildEntity.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField3"
                                insertValues = insertValues + ",@CustomField3"
                                If enumChildEntity.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", enumChildEntity.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField4"
                                insertValues = insertValues + ",@CustomField4"
                                If enumChildEntity.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", enumChildEntity.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField5"
                                insertValues = insertValues + ",@CustomField5"
                                If enumChildEntity.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", enumChildEntity.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField6"
                                insertValues = insertValues + ",@CustomField6"
                                If enumChildEntity.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", enumChildEntity.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField7"
                                insertValues = insertValues + ",@CustomField7"
                                If enumChildEntity.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", enumChildEntity.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField8"
                                insertValues = insertValues + ",@CustomField8"
                                If enumChildEntity.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", enumChildEntity.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField9"
                                insertValues = insertValues + ",@CustomField9"
                                If enumChildEntity.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", enumChildEntity.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField10"
                                insertValues = insertValues + ",@CustomField10"
                                If enumChildEntity.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", enumChildEntity.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField11"
                                insertValues = insertValues + ",@CustomField11"
                                If enumChildEntity.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", enumChildEntity.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField12"
                                insertValues = insertValues + ",@CustomField12"
                                If enumChildEntity.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", enumChildEntity.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField13"
                                insertValues = insertValues + ",@CustomField13"
                                If enumChildEntity.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", enumChildEntity.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField14"
                                insertValues = insertValues + ",@CustomField14"
                                If enumChildEntity.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", enumChildEntity.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField15"
                                insertValues = insertValues + ",@CustomField15"
                                'Add field for storing the parent's IDKEY
                                If enumChildEntity.PARENT_IDKEY <> "" Then
                                    ' Neither PARENT_IDKEY nor GroupPARENT_IDKEY is derived from
                                    ' the invoice here. Both come from the line entity as
                                    ' supplied, and each is left out of the INSERT when empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", enumChildEntity.PARENT_IDKEY)
                                    valueFields = valueFields + ",PARENT_IDKEY"
                                    insertValues = insertValues + ",@PARENT_IDKEY"
                                End If
                                'Add field for storing the parent's group IDKEY
                                If enumChildEntity.GroupPARENT_IDKEY <> "" Then
                                    ' When GroupPARENT_IDKEY is empty, the column is left out and
                                    ' takes its default.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", enumChildEntity.GroupPARENT_IDKEY)
                                    valueFields = valueFields + ",GroupPARENT_IDKEY"
                                    insertValues = insertValues + ",@GroupPARENT_IDKEY"
                                End If
                                ' As in the other child tables, -1 means no sequence number and
                                ' leaves the column out.
                                If enumChildEntity.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", enumChildEntity.SeqNum.ToString())
                                    valueFields = valueFields + ",SeqNum"
                                    insertValues = insertValues + ",@SeqNum"
                                End If
                                ' With TxnLineID, Desc and Amount set, the text becomes "INSERT
                                ' INTO invoicelineret (
                                ' TxnLineID,Description,Amount,CustomField1,…,CustomField15 )
                                ' VALUES (
                                ' @TxnLineID,@Description,@Amount,@CustomField1,…,@CustomField15
                                ' )".
                                sqlStatement = sqlStatement + valueFields + " ) VALUES ( " + insertValues + " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStatement
                            End With
                            ' Each line is inserted before the next one is built. If the fifth
                            ' line of an invoice throws, the first four stay in the table and the
                            ' rest of that invoice's lines are not attempted.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next

                        ' As in the linked transaction pass, this closing event is raised only
                        ' when every direct line of the invoice was inserted.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" + entity.TxnID + ". " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "")
                        Continue For
                    End Try
                End If
            Next

            ' In the third pass, each group row is inserted and then the lines inside that group
            ' are rewritten. Those lines go into invoicelineret, the same table the previous pass
            ' filled for the invoice's own lines.
            For Each entity As Invoice In _invoiceList
                ' An invoice with no groups skips the delete, so its stored invoicelinegroupret
                ' rows and the lines recorded under those groups stay as they were.
                If entity.invoiceLineGroupRetList.Count > 0 Then
                    Try
                        ' Invoices without groups skip this check, so in this last pass a cancel
                        ' is noticed only at an invoice that has groups. A cancel set after the
                        ' last such invoice lets the method return normally, without raising
                        ' CancelEvent.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This clears the invoice's stored groups before they are re-inserted. The
                        ' lines inside each group are cleared separately, group by group, after
                        ' each group row is written.
                        DeleteChildRecordFromDB("invoicelinegroupret", entity.TxnID)
                        RaiseEvent ChildTableEvent("InvoiceLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")
                        ' Progress here counts groups against the group total for the whole batch.
                        ' Two written invoices with 2 and 3 groups report (1,5), (2,5) and then
                        ' (1,5), (2,5), (3,5).
                        Dim enumCounter As Long = 0
                        For Each enumChildEntity As InvoiceLineGroupRet In entity.invoiceLineGroupRetList
                            enumCounter = enumCounter + 1
                            RaiseEvent ChildRecordEvent(enumCounter, invoiceLineGroupRetCount)
                            '--Update child table
                            'This code is for MySQL
                            valueFields = ""
                            insertValues = ""
                            ' A group row is written with its own INSERT before any of its lines.
                            ' Each group therefore already exists in invoicelinegroupret when the
                            ' delete call for its lines runs and its lines are inserted.
                            sqlStatement = "INSERT INTO invoicelinegroupret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()
                                ' The group's TxnLineID is used twice. It is the first column of
                                ' the group row, and after the insert it is the key passed to
                                ' DeleteChildGroupRecordFromDB for the lines inside the group.
                                If enumChildEntity.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", enumChildEntity.TxnLineID)
                                    valueFields = valueFields + "TxnLineID"
                                    insertValues = insertValues + "@TxnLineID"
                                End If
                                ' Each column of the ItemGroupRef pair is optional and left out
                                ' when blank.
                                If enumChildEntity.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", enumChildEntity.ItemGroupRef_ListID)
                                    valueFields = valueFields + ",ItemGroupRef_ListID"
                                    insertValues = insertValues + ",@ItemGroupRef_ListID"
                                End If
                                If enumChildEntity.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", enumChildEntity.ItemGroupRef_FullName)
                                    valueFields = valueFields + ",ItemGroupRef_FullName"
                                    insertValues = insertValues + ",@ItemGroupRef_FullName"
                                End If
                                If enumChildEntity.Desc <> "" Then
                                    ' The group uses the same Desc to Description mapping as the
                                    ' lines, for the same reserved-word reason.
                                    .Parameters.AddWithValue("@Description", enumChildEntity.Desc)
                                    valueFields = valueFields + ",Description"
                                    insertValues = insertValues + ",@Description"
                                End If
                                If enumChildEntity.Quantity <> "" Then
                                    ' The group's Quantity is written as a decimal and is not
                                    ' applied to the lines inside the group. Each line carries its
                                    ' own Quantity.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(enumChildEntity.Quantity))
                                    valueFields = valueFields + ",Quantity"
                                    insertValues = insertValues + ",@Quantity"
                                End If
                                If enumChildEntity.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", enumChildEntity.UnitOfMeasure)
                                    valueFields = valueFields + ",UnitOfMeasure"
                                    insertValues = insertValues + ",@UnitOfMeasure"
                                End If
                                If enumChildEntity.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", enumChildEntity.OverrideUOMSetRef_ListID)
                                    valueFields = valueFields + ",OverrideUOMSetRef_ListID"
                                    insertValues = insertValues + ",@OverrideUOMSetRef_ListID"
                                End If
                                If enumChildEntity.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", enumChildEntity.OverrideUOMSetRef_FullName)
                                    valueFields = valueFields + ",OverrideUOMSetRef_FullName"
                                    insertValues = insertValues + ",@OverrideUOMSetRef_FullName"
                                End If
                                If enumChildEntity.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup accepts only "True" or "False", ignoring
                                    ' case. Any other text throws and abandons the remaining
                                    ' groups of this invoice.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(enumChildEntity.IsPrintItemsInGroup))
                                    valueFields = valueFields + ",IsPrintItemsInGroup"
                                    insertValues = insertValues + ",@IsPrintItemsInGroup"
                                End If
                                If enumChildEntity.TotalAmount <> "" Then
                                    ' TotalAmount is stored as received. It is not recomputed from
                                    ' the lines inside the group.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(enumChildEntity.TotalAmount))
                                    valueFields = valueFields + ",TotalAmount"
                                    insertValues = insertValues + ",@TotalAmount"
                                End If
                                ' Groups carry the same fifteen always-listed custom fields as
                                ' invoices and lines, each sent as NULL when blank.
                                If enumChildEntity.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", enumChildEntity.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField1"
                                insertValues = insertValues + ",@CustomField1"
                                If enumChildEntity.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", enumChildEntity.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField2"
                                insertValues = insertValues + ",@CustomField2"
                                If enumChildEntity.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", enumChildEntity.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField3"
                                insertValues = insertValues + ",@CustomField3"
                                If enumChildEntity.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", enumChildEntity.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField4"
                                insertValues = insertValues + ",@CustomField4"
                                If enumChildEntity.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", enumChildEntity.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField5"
                                insertValues = insertValues + ",@CustomField5"
                                If enumChildEntity.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", enumChildEntity.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField6"
                                insertValues = insertValues + ",@CustomField6"
                                If enumChildEntity.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", enumChildEntity.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField7"
                                insertValues = insertValues + ",@CustomField7"
                                If enumChildEntity.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", enumChildEntity.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField8"
                                insertValues = insertValues + ",@CustomField8"
                                If enumChildEntity.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", enumChildEntity.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField9"
                                insertValues = insertValues + ",@CustomField9"
                                If enumChildEntity.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", enumChildEntity.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField10"
                                insertValues = insertValues + ",@CustomField10"
                                If enumChildEntity.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", enumChildEntity.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField11"
                                insertValues = insertValues + ",@CustomField11"
                                If enumChildEntity.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", enumChildEntity.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField12"
                                insertValues = insertValues + ",@CustomField12"
                                If enumChildEntity.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", enumChildEntity.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField13"
                                insertValues = insertValues + ",@CustomField13"
                                If enumChildEntity.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", enumChildEntity.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField14"
                                insertValues = insertValues + ",@CustomField14"
                                If enumChildEntity.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", enumChildEntity.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                valueFields = valueFields + ",CustomField15"
                                insertValues = insertValues + ",@CustomField15"
                                'Add field for storing the parent's IDKEY
                                If enumChildEntity.PARENT_IDKEY <> "" Then
                                    ' A group row carries PARENT_IDKEY but has no
                                    ' GroupPARENT_IDKEY column. Only rows written into
                                    ' invoicelineret have a column for a group's key.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", enumChildEntity.PARENT_IDKEY)
                                    valueFields = valueFields + ",PARENT_IDKEY"
                                    insertValues = insertValues + ",@PARENT_IDKEY"
                                End If
                                ' -1 means no sequence number, so the column is omitted.
                                If enumChildEntity.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", enumChildEntity.SeqNum.ToString())
                                    valueFields = valueFields + ",SeqNum"
                                    insertValues = insertValues + ",@SeqNum"
                                End If
                                ' A group with TxnLineID, ItemGroupRef_ListID and TotalAmount set
                                ' gives "INSERT INTO invoicelinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount,CustomField1,…,CustomField15
                                ' ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount,@CustomField1,…,@CustomField15
                                ' )".
                                sqlStatement = sqlStatement + valueFields + " ) VALUES ( " + insertValues + " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStatement
                            End With
                            ' The group insert completes before its lines are touched. If it
                            ' throws, the Catch skips this group's lines and every later group of
                            ' the invoice.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                            ' The lines inside a group are cleared by the group's TxnLineID, not
                            ' by the invoice's TxnID. This delete runs even when the group's line
                            ' list is empty. Such a group has its stored lines removed and nothing
                            ' replaces them, unlike the invoice-level passes, which skip the
                            ' delete for an empty list.
                            DeleteChildGroupRecordFromDB("invoicelineret", enumChildEntity.TxnLineID)
                            ' These inner lines raise no ChildRecordEvent, so progress in this
                            ' pass counts groups only. They use the same column scheme as the line
                            ' pass above. An exception in any of them skips the rest of this
                            ' invoice's groups.
                            For Each sub_enumChildEntity As InvoiceLineRet In enumChildEntity.invoiceLineRetList
                                ' The inner loop reuses valueFields, insertValues, sqlStatement
                                ' and commandMySQL. The group's statement has already run by this
                                ' point, so clearing them here cannot affect it. Moving the
                                ' group's execution below this loop would send the last line's
                                ' text in place of the group's.
                                valueFields = ""
                                insertValues = ""
                                sqlStatement = "INSERT INTO invoicelineret ( "
                                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                                With commandMySQL
                                    .Parameters.Clear()
                                    If sub_enumChildEntity.TxnLineID <> "" Then
                                        ' Grouped lines use the same column set as the direct-line
                                        ' pass. A column added to invoicelineret has to be added
                                        ' in both loops for grouped and ungrouped lines to be
                                        ' filled alike.
                                        .Parameters.AddWithValue("@TxnLineID", sub_enumChildEntity.TxnLineID)
                                        valueFields = valueFields + "TxnLineID"
                                        insertValues = insertValues + "@TxnLineID"
                                    End If
                                    If sub_enumChildEntity.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", sub_enumChildEntity.ItemRef_ListID)
                                        valueFields = valueFields + ",ItemRef_ListID"
                                        insertValues = insertValues + ",@ItemRef_ListID"
                                    End If
                                    If sub_enumChildEntity.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", sub_enumChildEntity.ItemRef_FullName)
                                        valueFields = valueFields + ",ItemRef_FullName"
                                        insertValues = insertValues + ",@ItemRef_FullName"
                                    End If
                                    If sub_enumChildEntity.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", sub_enumChildEntity.Desc)
                                        valueFields = valueFields + ",Description"
                                        insertValues = insertValues + ",@Description"
                                    End If
                                    If sub_enumChildEntity.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(sub_enumChildEntity.Quantity))
                                        valueFields = valueFields + ",Quantity"
                                        insertValues = insertValues + ",@Quantity"
                                    End If
                                    If sub_enumChildEntity.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", sub_enumChildEntity.UnitOfMeasure)
                                        valueFields = valueFields + ",UnitOfMeasure"
                                        insertValues = insertValues + ",@UnitOfMeasure"
                                    End If
                                    If sub_enumChildEntity.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", sub_enumChildEntity.OverrideUOMSetRef_ListID)
                                        valueFields = valueFields + ",OverrideUOMSetRef_ListID"
                                        insertValues = insertValues + ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If sub_enumChildEntity.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", sub_enumChildEntity.OverrideUOMSetRef_FullName)
                                        valueFields = valueFields + ",OverrideUOMSetRef_FullName"
                                        insertValues = insertValues + ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If sub_enumChildEntity.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(sub_enumChildEntity.Rate))
                                        valueFields = valueFields + ",Rate"
                                        insertValues = insertValues + ",@Rate"
                                    End If
                                    If sub_enumChildEntity.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(sub_enumChildEntity.RatePercent))
                                        valueFields = valueFields + ",RatePercent"
                                        insertValues = insertValues + ",@RatePercent"
                                    End If
                                    If sub_enumChildEntity.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", sub_enumChildEntity.ClassRef_ListID)
                                        valueFields = valueFields + ",ClassRef_ListID"
                                        insertValues = insertValues + ",@ClassRef_ListID"
                                    End If
                                    If sub_enumChildEntity.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", sub_enumChildEntity.ClassRef_FullName)
                                        valueFields = valueFields + ",ClassRef_FullName"
                                        insertValues = insertValues + ",@ClassRef_FullName"
                                    End If
                                    If sub_enumChildEntity.Amount <> "" Then
                                        ' Amounts on grouped lines are stored independently of the
                                        ' group's TotalAmount, and their sum is not compared with
                                        ' it.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(sub_enumChildEntity.Amount))
                                        valueFields = valueFields + ",Amount"
                                        insertValues = insertValues + ",@Amount"
                                    End If
                                    If sub_enumChildEntity.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(sub_enumChildEntity.TaxAmount))
                                        valueFields = valueFields + ",TaxAmount"
                                        insertValues = insertValues + ",@TaxAmount"
                                    End If
                                    If sub_enumChildEntity.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", sub_enumChildEntity.InvSiteRef_ListID)
                                        valueFields = valueFields + ",InvSiteRef_ListID"
                                        insertValues = insertValues + ",@InvSiteRef_ListID"
                                    End If
                                    If sub_enumChildEntity.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", sub_enumChildEntity.InvSiteRef_FullName)
                                        valueFields = valueFields + ",InvSiteRef_FullName"
                                        insertValues = insertValues + ",@InvSiteRef_FullName"
                                    End If
                                    If sub_enumChildEntity.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", sub_enumChildEntity.InvSiteLocRef_ListID)
                                        valueFields = valueFields + ",InvSiteLocRef_ListID"
                                        insertValues = insertValues + ",@InvSiteLocRef_ListID"
                                    End If
                                    If sub_enumChildEntity.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", sub_enumChildEntity.InvSiteLocRef_FullName)
                                        valueFields = valueFields + ",InvSiteLocRef_FullName"
                                        insertValues = insertValues + ",@InvSiteLocRef_FullName"
                                    End If
                                    If sub_enumChildEntity.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", sub_enumChildEntity.SerialNumber)
                                        valueFields = valueFields + ",SerialNumber"
                                        insertValues = insertValues + ",@SerialNumber"
                                    End If
                                    If sub_enumChildEntity.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", sub_enumChildEntity.LotNumber)
                                        valueFields = valueFields + ",LotNumber"
                                        insertValues = insertValues + ",@LotNumber"
                                    End If
                                    If sub_enumChildEntity.ServiceDate <> "" Then
                                        ' ServiceDate on a grouped line is converted with the
                                        ' current culture, like a direct line's. A text with no
                                        ' time part becomes midnight of that day.
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(sub_enumChildEntity.ServiceDate))
                                        valueFields = valueFields + ",ServiceDate"
                                        insertValues = insertValues + ",@ServiceDate"
                                    End If
                                    If sub_enumChildEntity.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", sub_enumChildEntity.SalesTaxCodeRef_ListID)
                                        valueFields = valueFields + ",SalesTaxCodeRef_ListID"
                                        insertValues = insertValues + ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If sub_enumChildEntity.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", sub_enumChildEntity.SalesTaxCodeRef_FullName)
                                        valueFields = valueFields + ",SalesTaxCodeRef_FullName"
                                        insertValues = insertValues + ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If sub_enumChildEntity.IsTaxable <> "" Then
                                        ' A bad IsTaxable text on any grouped line throws after
                                        ' the group row has been written. The group stays in the
                                        ' table with only the lines inserted before the failing
                                        ' one.
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(sub_enumChildEntity.IsTaxable))
                                        valueFields = valueFields + ",IsTaxable"
                                        insertValues = insertValues + ",@IsTaxable"
                                    End If
                                    If sub_enumChildEntity.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", sub_enumChildEntity.Other1)
                                        valueFields = valueFields + ",Other1"
                                        insertValues = insertValues + ",@Other1"
                                    End If
                                    If sub_enumChildEntity.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", sub_enumChildEntity.Other2)
                                        valueFields = valueFields + ",Other2"
                                        insertValues = insertValues + ",@Other2"
                                    End If
                                    If sub_enumChildEntity.LinkToTxn_TxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnID", sub_enumChildEntity.LinkToTxn_TxnID)
                                        valueFields = valueFields + ",LinkToTxn_TxnID"
                                        insertValues = insertValues + ",@LinkToTxn_TxnID"
                                    End If
                                    If sub_enumChildEntity.LinkToTxn_TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnLineID", sub_enumChildEntity.LinkToTxn_TxnLineID)
                                        valueFields = valueFields + ",LinkToTxn_TxnLineID"
                                        insertValues = insertValues + ",@LinkToTxn_TxnLineID"
                                    End If
                                    If sub_enumChildEntity.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", sub_enumChildEntity.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField1"
                                    insertValues = insertValues + ",@CustomField1"
                                    If sub_enumChildEntity.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", sub_enumChildEntity.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField2"
                                    insertValues = insertValues + ",@CustomField2"
                                    If sub_enumChildEntity.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", sub_enumChildEntity.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField3"
                                    insertValues = insertValues + ",@CustomField3"
                                    If sub_enumChildEntity.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", sub_enumChildEntity.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField4"
                                    insertValues = insertValues + ",@CustomField4"
                                    If sub_enumChildEntity.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", sub_enumChildEntity.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField5"
                                    insertValues = insertValues + ",@CustomField5"
                                    If sub_enumChildEntity.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", sub_enumChildEntity.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField6"
                                    insertValues = insertValues + ",@CustomField6"
                                    If sub_enumChildEntity.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", sub_enumChildEntity.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField7"
                                    insertValues = insertValues + ",@CustomField7"
                                    If sub_enumChildEntity.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", sub_enumChildEntity.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField8"
                                    insertValues = insertValues + ",@CustomField8"
                                    If sub_enumChildEntity.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", sub_enumChildEntity.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField9"
                                    insertValues = insertValues + ",@CustomField9"
                                    If sub_enumChildEntity.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", sub_enumChildEntity.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField10"
                                    insertValues = insertValues + ",@CustomField10"
                                    If sub_enumChildEntity.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", sub_enumChildEntity.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField11"
                                    insertValues = insertValues + ",@CustomField11"
                                    If sub_enumChildEntity.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", sub_enumChildEntity.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField12"
                                    insertValues = insertValues + ",@CustomField12"
                                    If sub_enumChildEntity.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", sub_enumChildEntity.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField13"
                                    insertValues = insertValues + ",@CustomField13"
                                    If sub_enumChildEntity.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", sub_enumChildEntity.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField14"
                                    insertValues = insertValues + ",@CustomField14"
                                    If sub_enumChildEntity.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", sub_enumChildEntity.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    valueFields = valueFields + ",CustomField15"
                                    insertValues = insertValues + ",@CustomField15"
                                    'Add field for storing the parent's IDKEY
                                    If sub_enumChildEntity.PARENT_IDKEY <> "" Then
                                        ' Grouped lines take PARENT_IDKEY and GroupPARENT_IDKEY
                                        ' from the line entity. This code fills neither from the
                                        ' enclosing group's TxnLineID or the invoice's TxnID.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", sub_enumChildEntity.PARENT_IDKEY)
                                        valueFields = valueFields + ",PARENT_IDKEY"
                                        insertValues = insertValues + ",@PARENT_IDKEY"
                                    End If
                                    'Add field for storing the parent's group IDKEY
                                    If sub_enumChildEntity.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", sub_enumChildEntity.GroupPARENT_IDKEY)
                                        valueFields = valueFields + ",GroupPARENT_IDKEY"
                                        insertValues = insertValues + ",@GroupPARENT_IDKEY"
                                    End If
                                    ' The SeqNum of a grouped line is written as the entity
                                    ' carries it, not offset by its group's position or SeqNum.
                                    If sub_enumChildEntity.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", sub_enumChildEntity.SeqNum.ToString())
                                        valueFields = valueFields + ",SeqNum"
                                        insertValues = insertValues + ",@SeqNum"
                                    End If
                                    ' For example, a line with only TxnLineID, ItemRef_ListID and
                                    ' Quantity set gives "INSERT INTO invoicelineret (
                                    ' TxnLineID,ItemRef_ListID,Quantity,CustomField1,…,CustomField15
                                    ' ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@Quantity,@CustomField1,…,@CustomField15
                                    ' )".
                                    sqlStatement = sqlStatement + valueFields + " ) VALUES ( " + insertValues + " )"
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlStatement
                                End With
                                ' For a group with three lines where the second fails, the group
                                ' row and the first line remain. The third line and all later
                                ' groups of the invoice are not written.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                        Next

                        ' The closing table event is raised once per invoice, after all its groups
                        ' and their inner lines are written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure anywhere in this invoice's groups or their lines ends up here.
                        ' Groups and lines inserted before it stay in place, and the next invoice
                        ' is processed.
                        glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" + entity.TxnID + ". " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "")
                        Continue For
                    End Try
                End If
            Next
        End If
    End Sub

End Class
