Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKCore10.Module_SDKCore

Partial Class CreditMemos
#Region "SQL Server CreditMemos Table Get From DB and Populate"
    ''' <summary>
    ''' Writes every CreditMemo in the list to the creditmemo table. A record is updated when a row
    ''' with the same TxnID is found and inserted otherwise. When gSupportSubTablesPopulate is set,
    ''' three more passes over the same list follow, one each for linkedtxnret, creditmemolineret
    ''' and creditmemolinegroupret. Errors are caught per record in the first pass and per parent in
    ''' the child passes; each is logged and passed to NewError, and processing moves on. Results
    ''' reach the caller only through gRowsAdded, gRowsUpdated and the raised events.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _creditMemoList As List(Of CreditMemo))

        ' Holds only the text of the existence check. It is set each time that check runs and is
        ' never joined into an INSERT or UPDATE, so rewording the check cannot change the write
        ' statements built later for the same record.
        Dim sSQLCmd As String = ""
        ' Holds the statement being built: first the UPDATE or INSERT for a credit note, then each
        ' child-row INSERT in the passes below. Every catch in this method writes its current text
        ' into the log, so a log entry shows the placeholders of the statement in progress but
        ' never the bound values.
        Dim sSQLIns As String = ""
        ' Shared by every INSERT in this method and emptied before each one is built.
        Dim sSQLFields As String = ""
        ' Built in step with sSQLFields. Every block that adds a column name to one list adds the
        ' matching placeholder to the other, at the same position. Both lists start empty for each
        ' INSERT and are joined only once, when the statement is closed with " ) VALUES ( ".
        Dim sSQLValues As String = ""
        ' Declared as Object because it holds the boxed result of ExecuteScalar. The later "> 0"
        ' test on it is late-bound, which compiles only with Option Strict Off. The initial 0
        ' sends a record to the INSERT branch when no existence check has run yet.
        Dim lCountReturned As Object = 0
        ' Running totals of child rows, summed in the parent loop and passed as the total argument
        ' of ChildRecordEvent.
        Dim nTotalLinkedTxnReceived As Long = 0
        ' Sum of creditMemoLineRetList counts over the credit notes that got through the first
        ' pass. It counts only lines placed directly under a note, never lines inside groups, and
        ' it is the total reported by ChildRecordEvent in the second pass. Example: notes with 2
        ' and 4 ungrouped lines give a total of 6.
        Dim nTotalCreditMemoLineRetReceived As Long = 0
        ' Sums group counts, not the lines inside the groups. A note with 2 groups of 3 lines each
        ' adds 2, and that sum is the total the third pass reports with ChildRecordEvent.
        Dim nTotalCreditMemoLineGroupRetReceived As Long = 0

        'First Add to CreditMemos

        Try
            ' Credit notes are written in list order, one statement each. An empty list runs no
            ' statement and raises no event here. The child passes below then find nothing to do
            ' either, because they loop over the same list.
            For Each pCreditMemo As CreditMemo In _creditMemoList
                ' Per-record Try. A failed conversion or SQL error for one credit note is logged
                ' and recorded, and the loop continues with the next note. For the failing record,
                ' the counters and child totals further down are not updated.
                Try
                    ' Checked at the top of each record, so a cancel takes effect only between
                    ' records, never between the statement for a record and its counters. Exit Sub
                    ' also skips all child-table passes, and rows already written stay in place.
                    If gCancel Then
                        ' Tells the listener that the run stopped. Records handled before this one
                        ' keep their rows, and gRowsAdded and gRowsUpdated keep the counts they
                        ' already reached; nothing is rolled back.
                        RaiseEvent CancelEvent()
                        ' Leaves the whole method, not only this loop. No child table is touched
                        ' for any record, not even for credit notes whose own row was already
                        ' written earlier in this pass.
                        Exit Sub
                    End If

                    ' Emptied before the existence check, so if the SELECT throws, this record's
                    ' log line shows no statement rather than the previous record's.
                    ' lCountReturned is not reset here. When the check is skipped, the value left
                    ' by the last check that ran, or the initial 0, decides between UPDATE and
                    ' INSERT.
                    sSQLIns = ""

                    ' Raised once for each credit note, before its statement is built, so a form
                    ' that shows this text sees the same message repeated for every record in the
                    ' list.
                    RaiseEvent StatusEvent("Sending to database: CreditMemo")

                    'Does this record already exist?
                    'If supporting User Data Fields, Append, or Table had records then will need to check if record exists, 
                    ' otherwise we would be checking everytime for nothing.
                    'NOTE if first time and Faster Method and Table was empty then there should be an Exception error
                    If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                        'Check for existing key
                        sSQLCmd = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = @TxnID"

                        'Note this command is cleared automatically by the construktor of SqlCommand below in the Else part
                        commandSQL = New SqlCommand(sSQLCmd, oConnSQL)
                        ' If(..., "") passes an empty string when TxnID is Nothing. A SqlParameter
                        ' whose value is Nothing is treated as not supplied and the query fails.
                        ' An empty string runs and matches only a row whose TxnID is itself empty.
                        commandSQL.Parameters.AddWithValue("@TxnID", If(pCreditMemo.TxnID, ""))

                        ' COUNT(*) always returns exactly one row. ExecuteScalar therefore yields
                        ' an Integer here: 0 when the TxnID is not stored, 1 or more when it is.
                        lCountReturned = commandSQL.ExecuteScalar
                    End If
                    'e.g. Update
                    If lCountReturned > 0 Then
                        ' Rule for the UPDATE branch. Reference pairs, addresses, RefNumber, FOB,
                        ' Memo, Other and the custom fields are always named in the SET list and
                        ' receive NULL when the incoming value is blank, so clearing them at the
                        ' source clears them here. Dates, numbers, booleans, EditSequence,
                        ' PONumber, CustSalesTaxCodeRef, ExternalGUID and UserData are named only
                        ' when non-blank, so a blank value leaves the stored column as it was. A
                        ' new field has to be placed deliberately in one group or the other.
                        sSQLIns = "UPDATE creditmemo Set "

                        ' A fresh SqlCommand per statement keeps parameters added for an earlier
                        ' record out of this one. It also replaces the command used for the
                        ' existence check.
                        commandSQL = New SqlCommand
                        ' Everything up to End With fills the one command object for this record's
                        ' UPDATE: parameters first, then connection, command type and text. The
                        ' text is assigned last because it is complete only after every optional
                        ' clause and the WHERE clause have been appended.
                        With commandSQL
                            ' A new SqlCommand starts with an empty parameter collection, so the
                            ' only parameters bound are the ones added below for this record. Each
                            ' name is added at most once per statement, because every field block
                            ' adds its parameter in only one branch of its If.
                            .Parameters.Clear()
                            'Notes:
                            ' Fields with unique indexes or unique identifiers cannot be null and this includes ID fields
                            If Not pCreditMemo.TimeCreated = "" Then
                                ' Convert.ToDateTime parses with the current culture; text it
                                ' cannot read throws FormatException and ends this record through
                                ' the catch below. AddWithValue infers SQL datetime for a DateTime
                                ' value, and that type's range starts in 1753, so an earlier date
                                ' fails when the statement runs.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pCreditMemo.TimeCreated))
                                ' This clause has no leading comma; every later clause brings its
                                ' own ", column=@param".
                                sSQLIns = sSQLIns & "TimeCreated=@TimeCreated"
                            End If
                            ' A blank value leaves TimeModified out of the SET list, so the stored
                            ' value survives. In VB, comparing a Nothing string to "" with = gives
                            ' True, so a property that was never filled counts as blank here and
                            ' in every later check. A single space is not blank and goes on to the
                            ' parse.
                            If Not pCreditMemo.TimeModified = "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pCreditMemo.TimeModified))
                                sSQLIns = sSQLIns & ",TimeModified=@TimeModified"
                            End If
                            ' Bound as text exactly as received. It is neither parsed nor checked,
                            ' so whatever form the source gives is stored unchanged, and a blank
                            ' keeps the stored value.
                            If Not pCreditMemo.EditSequence = "" Then
                                .Parameters.AddWithValue("@EditSequence", pCreditMemo.EditSequence)
                                sSQLIns = sSQLIns & ",EditSequence=@EditSequence"
                            End If
                            ' A blank value keeps the stored number. The parse runs while the
                            ' statement is still being built, so a value that is not a whole
                            ' number ends this record before anything is sent to the server, and
                            ' no part of the update is applied.
                            If Not pCreditMemo.TxnNumber = "" Then
                                ' Integer.Parse accepts only a whole number with an optional sign
                                ' and surrounding spaces. "12" works, while "12.0" and "1,200"
                                ' throw FormatException. Any value beyond 2147483647 throws
                                ' OverflowException.
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(pCreditMemo.TxnNumber))
                                sSQLIns = sSQLIns & ",TxnNumber=@TxnNumber"
                            End If
                            ' The ListID and FullName of a reference are handled separately. A
                            ' note that has a FullName but no ListID stores the name and sets the
                            ' ListID column to NULL. For a String value, AddWithValue infers a
                            ' Unicode text parameter sized to the value.
                            If Not pCreditMemo.CustomerRef_ListID = "" Then
                                .Parameters.AddWithValue("@CustomerRef_ListID", pCreditMemo.CustomerRef_ListID)
                            Else
                                ' Convert.DBNull binds SQL NULL as a supplied value. Nothing in
                                ' its place would count as a missing parameter and fail the whole
                                ' statement.
                                .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                            End If
                            ' Appended outside the If, so CustomerRef_ListID is rewritten on every
                            ' update, set to NULL when blank.
                            sSQLIns = sSQLIns & ",CustomerRef_ListID=@CustomerRef_ListID"
                            ' Like the ListID above, this column is always in the SET list. If the
                            ' source sends only one half of the pair, the update stores that half
                            ' and sets the other half to NULL.
                            If Not pCreditMemo.CustomerRef_FullName = "" Then
                                .Parameters.AddWithValue("@CustomerRef_FullName", pCreditMemo.CustomerRef_FullName)
                            Else
                                .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomerRef_FullName=@CustomerRef_FullName"
                            ' ClassRef is nulled when blank, like CustomerRef. A note taken out of
                            ' every class at the source has its class columns cleared here on the
                            ' next update.
                            If Not pCreditMemo.ClassRef_ListID = "" Then
                                .Parameters.AddWithValue("@ClassRef_ListID", pCreditMemo.ClassRef_ListID)
                            Else
                                .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ClassRef_ListID=@ClassRef_ListID"
                            If Not pCreditMemo.ClassRef_FullName = "" Then
                                .Parameters.AddWithValue("@ClassRef_FullName", pCreditMemo.ClassRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ClassRef_FullName=@ClassRef_FullName"
                            ' Both ARAccountRef columns belong to the always-written group. After
                            ' an update their values depend only on this record, never on what was
                            ' stored before.
                            If Not pCreditMemo.ARAccountRef_ListID = "" Then
                                .Parameters.AddWithValue("@ARAccountRef_ListID", pCreditMemo.ARAccountRef_ListID)
                            Else
                                .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                            If Not pCreditMemo.ARAccountRef_FullName = "" Then
                                .Parameters.AddWithValue("@ARAccountRef_FullName", pCreditMemo.ARAccountRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                            ' TemplateRef follows the same NULL-when-blank rule. The ListID and
                            ' FullName parameters have distinct names, so each placeholder in the
                            ' SET list finds its own value.
                            If Not pCreditMemo.TemplateRef_ListID = "" Then
                                .Parameters.AddWithValue("@TemplateRef_ListID", pCreditMemo.TemplateRef_ListID)
                            Else
                                .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",TemplateRef_ListID=@TemplateRef_ListID"
                            If Not pCreditMemo.TemplateRef_FullName = "" Then
                                .Parameters.AddWithValue("@TemplateRef_FullName", pCreditMemo.TemplateRef_FullName)
                            Else
                                .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",TemplateRef_FullName=@TemplateRef_FullName"
                            ' Unlike the reference pairs above, a blank TxnDate keeps the stored
                            ' date. A value that parses is bound as a DateTime, and any time of
                            ' day in the text is kept.
                            If Not pCreditMemo.TxnDate = "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pCreditMemo.TxnDate))
                                sSQLIns = sSQLIns & ",TxnDate=@TxnDate"
                            End If
                            'Null because the user can blank this out
                            If Not pCreditMemo.RefNumber = "" Then
                                ' Bound as text, so leading zeros and letters in the reference
                                ' number survive. A blank source value makes the column NULL, as
                                ' the comment above says.
                                .Parameters.AddWithValue("@RefNumber", pCreditMemo.RefNumber)
                            Else
                                .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",RefNumber=@RefNumber"
                            ' Each bill-address part is its own column with its own
                            ' NULL-when-blank rule. Example: a source address with only Addr1 and
                            ' City filled leaves Addr2 to Addr5, State, PostalCode, Country and
                            ' Note all NULL after the update, whatever they held before.
                            If Not pCreditMemo.BillAddress_Addr1 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr1", pCreditMemo.BillAddress_Addr1)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Addr1=@BillAddress_Addr1"
                            If Not pCreditMemo.BillAddress_Addr2 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr2", pCreditMemo.BillAddress_Addr2)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Addr2=@BillAddress_Addr2"
                            If Not pCreditMemo.BillAddress_Addr3 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr3", pCreditMemo.BillAddress_Addr3)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Addr3=@BillAddress_Addr3"
                            If Not pCreditMemo.BillAddress_Addr4 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr4", pCreditMemo.BillAddress_Addr4)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Addr4=@BillAddress_Addr4"
                            If Not pCreditMemo.BillAddress_Addr5 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr5", pCreditMemo.BillAddress_Addr5)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Addr5=@BillAddress_Addr5"
                            ' City, state and postal code are stored as plain text. Nothing here
                            ' checks them against each other or trims or normalises them, so "
                            ' Springfield" keeps its leading spaces.
                            If Not pCreditMemo.BillAddress_City = "" Then
                                .Parameters.AddWithValue("@BillAddress_City", pCreditMemo.BillAddress_City)
                            Else
                                .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_City=@BillAddress_City"
                            If Not pCreditMemo.BillAddress_State = "" Then
                                .Parameters.AddWithValue("@BillAddress_State", pCreditMemo.BillAddress_State)
                            Else
                                .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_State=@BillAddress_State"
                            If Not pCreditMemo.BillAddress_PostalCode = "" Then
                                .Parameters.AddWithValue("@BillAddress_PostalCode", pCreditMemo.BillAddress_PostalCode)
                            Else
                                .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                            If Not pCreditMemo.BillAddress_Country = "" Then
                                .Parameters.AddWithValue("@BillAddress_Country", pCreditMemo.BillAddress_Country)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Country=@BillAddress_Country"
                            If Not pCreditMemo.BillAddress_Note = "" Then
                                .Parameters.AddWithValue("@BillAddress_Note", pCreditMemo.BillAddress_Note)
                            Else
                                .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",BillAddress_Note=@BillAddress_Note"
                            ' The ship address repeats the bill-address block column by column
                            ' under ShipAddress_ names. The INSERT branch below has a matching
                            ' block for each of these columns, so a column added to the UPDATE has
                            ' no insert counterpart unless one is also added there.
                            If Not pCreditMemo.ShipAddress_Addr1 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr1", pCreditMemo.ShipAddress_Addr1)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                            If Not pCreditMemo.ShipAddress_Addr2 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr2", pCreditMemo.ShipAddress_Addr2)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                            If Not pCreditMemo.ShipAddress_Addr3 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr3", pCreditMemo.ShipAddress_Addr3)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                            If Not pCreditMemo.ShipAddress_Addr4 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr4", pCreditMemo.ShipAddress_Addr4)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                            If Not pCreditMemo.ShipAddress_Addr5 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr5", pCreditMemo.ShipAddress_Addr5)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                            If Not pCreditMemo.ShipAddress_City = "" Then
                                .Parameters.AddWithValue("@ShipAddress_City", pCreditMemo.ShipAddress_City)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_City=@ShipAddress_City"
                            If Not pCreditMemo.ShipAddress_State = "" Then
                                .Parameters.AddWithValue("@ShipAddress_State", pCreditMemo.ShipAddress_State)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_State=@ShipAddress_State"
                            If Not pCreditMemo.ShipAddress_PostalCode = "" Then
                                .Parameters.AddWithValue("@ShipAddress_PostalCode", pCreditMemo.ShipAddress_PostalCode)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                            If Not pCreditMemo.ShipAddress_Country = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Country", pCreditMemo.ShipAddress_Country)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Country=@ShipAddress_Country"
                            If Not pCreditMemo.ShipAddress_Note = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Note", pCreditMemo.ShipAddress_Note)
                            Else
                                .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipAddress_Note=@ShipAddress_Note"
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case and with surrounding spaces. "1", "0" and "yes" throw
                            ' FormatException and end the record.
                            If Not pCreditMemo.IsPending = "" Then
                                ' Bound as a Boolean, which AddWithValue sends as SQL bit: "True"
                                ' is stored as 1 and "False" as 0.
                                .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(pCreditMemo.IsPending))
                                ' Written only when non-blank, so a blank IsPending keeps the
                                ' stored value.
                                sSQLIns = sSQLIns & ",IsPending=@IsPending"
                            End If
                            ' PONumber is written only when non-blank, so a blank leaves the
                            ' stored PO number unchanged. RefNumber above is nulled instead.
                            If Not pCreditMemo.PONumber = "" Then
                                ' Bound as text, so a PO number such as "00123" keeps its leading
                                ' zeros and is never converted to a number.
                                .Parameters.AddWithValue("@PONumber", pCreditMemo.PONumber)
                                sSQLIns = sSQLIns & ",PONumber=@PONumber"
                            End If
                            ' Reference pairs such as TermsRef are always written, NULL when
                            ' blank, so a reference removed at the source is removed here too.
                            If Not pCreditMemo.TermsRef_ListID = "" Then
                                .Parameters.AddWithValue("@TermsRef_ListID", pCreditMemo.TermsRef_ListID)
                            Else
                                .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",TermsRef_ListID=@TermsRef_ListID"
                            If Not pCreditMemo.TermsRef_FullName = "" Then
                                .Parameters.AddWithValue("@TermsRef_FullName", pCreditMemo.TermsRef_FullName)
                            Else
                                .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",TermsRef_FullName=@TermsRef_FullName"
                            ' Written only when non-blank; a blank DueDate leaves the stored date
                            ' in place.
                            If Not pCreditMemo.DueDate = "" Then
                                ' Parsed like the other dates. A DueDate that is present at the
                                ' source but cannot be read ends the whole record rather than
                                ' being skipped, so none of the update is applied.
                                .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(pCreditMemo.DueDate))
                                sSQLIns = sSQLIns & ",DueDate=@DueDate"
                            End If
                            ' SalesRepRef belongs to the always-written group. An update with a
                            ' blank sales rep clears both columns, the same as the other reference
                            ' pairs.
                            If Not pCreditMemo.SalesRepRef_ListID = "" Then
                                .Parameters.AddWithValue("@SalesRepRef_ListID", pCreditMemo.SalesRepRef_ListID)
                            Else
                                .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                            If Not pCreditMemo.SalesRepRef_FullName = "" Then
                                .Parameters.AddWithValue("@SalesRepRef_FullName", pCreditMemo.SalesRepRef_FullName)
                            Else
                                .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                            ' FOB is free text that becomes NULL when blank, unlike PONumber,
                            ' which keeps its stored value when blank.
                            If Not pCreditMemo.FOB = "" Then
                                .Parameters.AddWithValue("@FOB", pCreditMemo.FOB)
                            Else
                                .Parameters.AddWithValue("@FOB", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",FOB=@FOB"
                            ' Same rule as DueDate: a blank ShipDate keeps the stored value.
                            If Not pCreditMemo.ShipDate = "" Then
                                .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(pCreditMemo.ShipDate))
                                sSQLIns = sSQLIns & ",ShipDate=@ShipDate"
                            End If
                            ' The two ShipMethodRef columns are nulled independently. A blank
                            ' FullName with a ListID present stores only the ListID.
                            If Not pCreditMemo.ShipMethodRef_ListID = "" Then
                                .Parameters.AddWithValue("@ShipMethodRef_ListID", pCreditMemo.ShipMethodRef_ListID)
                            Else
                                .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                            If Not pCreditMemo.ShipMethodRef_FullName = "" Then
                                .Parameters.AddWithValue("@ShipMethodRef_FullName", pCreditMemo.ShipMethodRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                            ' Convert.ToDecimal parses with the current culture. Where "." is the
                            ' decimal mark, "12.50" gives 12.50. Where "," is the decimal mark and
                            ' "." groups thousands, the same text gives 1250. Text it cannot read
                            ' throws FormatException and ends this record.
                            If Not pCreditMemo.Subtotal = "" Then
                                ' Bound as Decimal, so an amount such as 0.10 keeps its exact
                                ' value instead of passing through binary floating point.
                                ' Whitespace-only text, or exponent notation such as "1E3", is not
                                ' accepted by this parse and ends the record.
                                .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(pCreditMemo.Subtotal))
                                sSQLIns = sSQLIns & ",Subtotal=@Subtotal"
                            End If
                            ' ItemSalesTaxRef is always rewritten, and set to NULL when blank.
                            ' SalesTaxPercentage and SalesTaxTotal below are written only when
                            ' present, so with a blank tax item and blank tax figures the stored
                            ' percentage and total stay as they were.
                            If Not pCreditMemo.ItemSalesTaxRef_ListID = "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", pCreditMemo.ItemSalesTaxRef_ListID)
                            Else
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                            If Not pCreditMemo.ItemSalesTaxRef_FullName = "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", pCreditMemo.ItemSalesTaxRef_FullName)
                            Else
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                            If Not pCreditMemo.SalesTaxPercentage = "" Then
                                ' Stored as the number received, without dividing by 100: "7.5" is
                                ' written as 7.5.
                                .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(pCreditMemo.SalesTaxPercentage))
                                sSQLIns = sSQLIns & ",SalesTaxPercentage=@SalesTaxPercentage"
                            End If
                            ' A blank value keeps the stored tax total. A present value goes
                            ' through the same culture-dependent Decimal parse as Subtotal.
                            If Not pCreditMemo.SalesTaxTotal = "" Then
                                .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(pCreditMemo.SalesTaxTotal))
                                sSQLIns = sSQLIns & ",SalesTaxTotal=@SalesTaxTotal"
                            End If
                            ' Written only when non-blank; a blank TotalAmount leaves the stored
                            ' amount.
                            If Not pCreditMemo.TotalAmount = "" Then
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pCreditMemo.TotalAmount))
                                sSQLIns = sSQLIns & ",TotalAmount=@TotalAmount"
                            End If
                            If Not pCreditMemo.CreditRemaining = "" Then
                                ' Stored as received. Nothing here recomputes the remaining credit
                                ' from TotalAmount or from linked transactions, and a blank keeps
                                ' the stored figure.
                                .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(pCreditMemo.CreditRemaining))
                                sSQLIns = sSQLIns & ",CreditRemaining=@CreditRemaining"
                            End If
                            ' The currency reference pair is always written, and set to NULL when
                            ' blank, so a change of currency reference at the source replaces both
                            ' columns.
                            If Not pCreditMemo.CurrencyRef_ListID = "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", pCreditMemo.CurrencyRef_ListID)
                            Else
                                .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                            If Not pCreditMemo.CurrencyRef_FullName = "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", pCreditMemo.CurrencyRef_FullName)
                            Else
                                .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                            ' ExchangeRate and CreditRemainingInHomeCurrency are stored as
                            ' received. Nothing here derives one from the other or from
                            ' CreditRemaining.
                            If Not pCreditMemo.ExchangeRate = "" Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(pCreditMemo.ExchangeRate))
                                sSQLIns = sSQLIns & ",ExchangeRate=@ExchangeRate"
                            End If
                            If Not pCreditMemo.CreditRemainingInHomeCurrency = "" Then
                                ' Same Decimal parse as the other amounts. A blank value keeps the
                                ' stored home-currency figure.
                                .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(pCreditMemo.CreditRemainingInHomeCurrency))
                                sSQLIns = sSQLIns & ",CreditRemainingInHomeCurrency=@CreditRemainingInHomeCurrency"
                            End If
                            If Not pCreditMemo.Memo = "" Then
                                ' @FooMemo feeds the column [Memo]. The parameter name and the
                                ' name in the SET clause must change together.
                                .Parameters.AddWithValue("@FooMemo", pCreditMemo.Memo)
                            Else
                                .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                            End If
                            ' The brackets make Memo a delimited identifier, read as a column name
                            ' whatever words the server reserves.
                            sSQLIns = sSQLIns & ",[Memo]=@FooMemo"
                            ' CustomerMsgRef follows the NULL-when-blank rule of the other
                            ' reference pairs, with each half decided on its own.
                            If Not pCreditMemo.CustomerMsgRef_ListID = "" Then
                                .Parameters.AddWithValue("@CustomerMsgRef_ListID", pCreditMemo.CustomerMsgRef_ListID)
                            Else
                                .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                            If Not pCreditMemo.CustomerMsgRef_FullName = "" Then
                                .Parameters.AddWithValue("@CustomerMsgRef_FullName", pCreditMemo.CustomerMsgRef_FullName)
                            Else
                                .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                            ' Bound as bit, like IsPending. A blank value keeps the stored flag,
                            ' so the flag changes only when the source gives an explicit "True" or
                            ' "False".
                            If Not pCreditMemo.IsToBePrinted = "" Then
                                .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(pCreditMemo.IsToBePrinted))
                                sSQLIns = sSQLIns & ",IsToBePrinted=@IsToBePrinted"
                            End If
                            If Not pCreditMemo.IsToBeEmailed = "" Then
                                ' Same rule as IsToBePrinted: written as bit when present, and
                                ' left untouched when blank.
                                .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(pCreditMemo.IsToBeEmailed))
                                sSQLIns = sSQLIns & ",IsToBeEmailed=@IsToBeEmailed"
                            End If
                            If Not pCreditMemo.IsTaxIncluded = "" Then
                                ' Same as the other flags. A text that is neither "True" nor
                                ' "False" ends the record before the statement runs.
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(pCreditMemo.IsTaxIncluded))
                                sSQLIns = sSQLIns & ",IsTaxIncluded=@IsTaxIncluded"
                            End If
                            ' Unlike the other reference pairs, CustSalesTaxCodeRef is written
                            ' only when non-blank, so an update never clears it.
                            If Not pCreditMemo.CustSalesTaxCodeRef_ListID = "" Then
                                .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", pCreditMemo.CustSalesTaxCodeRef_ListID)
                                sSQLIns = sSQLIns & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                            End If
                            If Not pCreditMemo.CustSalesTaxCodeRef_FullName = "" Then
                                .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", pCreditMemo.CustSalesTaxCodeRef_FullName)
                                sSQLIns = sSQLIns & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                            End If
                            If Not pCreditMemo.Other = "" Then
                                ' Bound as plain text and set to NULL when blank, like Memo and
                                ' FOB.
                                .Parameters.AddWithValue("@Other", pCreditMemo.Other)
                            Else
                                .Parameters.AddWithValue("@Other", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",Other=@Other"
                            ' Passed as a string; whatever type the column has, it receives the
                            ' text as given.
                            If Not pCreditMemo.ExternalGUID = "" Then
                                .Parameters.AddWithValue("@ExternalGUID", pCreditMemo.ExternalGUID)
                                sSQLIns = sSQLIns & ",ExternalGUID=@ExternalGUID"
                            End If
                            'Blank user data fields so set to nothing
                            If Not pCreditMemo.CustomField1 = "" Then
                                ' Each custom field binds either its text or DBNull. Even when all
                                ' fifteen are blank, the update still sets all fifteen columns to
                                ' NULL, because every one of them is named in the SET list.
                                .Parameters.AddWithValue("@CustomField1", pCreditMemo.CustomField1)
                            Else
                                .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                            End If
                            ' Appended outside the If, so all fifteen custom fields are rewritten
                            ' on every update, NULL when blank.
                            sSQLIns = sSQLIns & ",CustomField1=@CustomField1"
                            If Not pCreditMemo.CustomField2 = "" Then
                                .Parameters.AddWithValue("@CustomField2", pCreditMemo.CustomField2)
                            Else
                                .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField2=@CustomField2"
                            If Not pCreditMemo.CustomField3 = "" Then
                                .Parameters.AddWithValue("@CustomField3", pCreditMemo.CustomField3)
                            Else
                                .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField3=@CustomField3"
                            If Not pCreditMemo.CustomField4 = "" Then
                                .Parameters.AddWithValue("@CustomField4", pCreditMemo.CustomField4)
                            Else
                                .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField4=@CustomField4"
                            If Not pCreditMemo.CustomField5 = "" Then
                                .Parameters.AddWithValue("@CustomField5", pCreditMemo.CustomField5)
                            Else
                                .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField5=@CustomField5"
                            If Not pCreditMemo.CustomField6 = "" Then
                                .Parameters.AddWithValue("@CustomField6", pCreditMemo.CustomField6)
                            Else
                                .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField6=@CustomField6"
                            If Not pCreditMemo.CustomField7 = "" Then
                                .Parameters.AddWithValue("@CustomField7", pCreditMemo.CustomField7)
                            Else
                                .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField7=@CustomField7"
                            If Not pCreditMemo.CustomField8 = "" Then
                                .Parameters.AddWithValue("@CustomField8", pCreditMemo.CustomField8)
                            Else
                                .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField8=@CustomField8"
                            If Not pCreditMemo.CustomField9 = "" Then
                                .Parameters.AddWithValue("@CustomField9", pCreditMemo.CustomField9)
                            Else
                                .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField9=@CustomField9"
                            If Not pCreditMemo.CustomField10 = "" Then
                                .Parameters.AddWithValue("@CustomField10", pCreditMemo.CustomField10)
                            Else
                                .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField10=@CustomField10"
                            If Not pCreditMemo.CustomField11 = "" Then
                                .Parameters.AddWithValue("@CustomField11", pCreditMemo.CustomField11)
                            Else
                                .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField11=@CustomField11"
                            If Not pCreditMemo.CustomField12 = "" Then
                                .Parameters.AddWithValue("@CustomField12", pCreditMemo.CustomField12)
                            Else
                                .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField12=@CustomField12"
                            If Not pCreditMemo.CustomField13 = "" Then
                                .Parameters.AddWithValue("@CustomField13", pCreditMemo.CustomField13)
                            Else
                                .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField13=@CustomField13"
                            If Not pCreditMemo.CustomField14 = "" Then
                                .Parameters.AddWithValue("@CustomField14", pCreditMemo.CustomField14)
                            Else
                                .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                            End If
                            sSQLIns = sSQLIns & ",CustomField14=@CustomField14"
                            If Not pCreditMemo.CustomField15 = "" Then
                                .Parameters.AddWithValue("@CustomField15", pCreditMemo.CustomField15)
                            Else
                                .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                            End If
                            ' This is the last of the custom fields. Because the reference pairs,
                            ' addresses and these fifteen columns are always named, the SET list
                            ' is never empty, even for a record whose conditional fields are all
                            ' blank.
                            sSQLIns = sSQLIns & ",CustomField15=@CustomField15"
                            ' Written only when non-blank; a blank UserData leaves the stored
                            ' value.
                            If Not pCreditMemo.UserData = "" Then
                                .Parameters.AddWithValue("@UserData", pCreditMemo.UserData)
                                sSQLIns = sSQLIns & ",UserData=@UserData"
                            End If

                            ' Without TimeCreated the SET list would start with a comma.
                            sSQLIns = sSQLIns.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")
                            ' Added last because the WHERE clause must follow the whole SET list.
                            ' It limits the update to the row with this TxnID.
                            If Not pCreditMemo.TxnID = "" Then
                                ' The same TxnID that the existence check counted, so the update
                                ' targets the row whose presence sent this record down the UPDATE
                                ' branch.
                                .Parameters.AddWithValue("@TxnID", pCreditMemo.TxnID)
                                sSQLIns = sSQLIns & " WHERE TxnID=@TxnID"
                            End If

                            ' oConnSQL must already be open. ExecuteNonQuery on a closed
                            ' connection throws InvalidOperationException, which the catch below
                            ' records against this record.
                            .Connection = oConnSQL

                            ' Text means CommandText is sent as a SQL batch with parameters, not
                            ' looked up as the name of a stored procedure.
                            .CommandType = Data.CommandType.Text

                            ' The finished statement, for example "UPDATE creditmemo Set
                            ' TimeCreated=@TimeCreated,CustomerRef_ListID=@CustomerRef_ListID,...
                            ' WHERE TxnID=@TxnID", with every placeholder matched by a parameter
                            ' added above.
                            .CommandText = sSQLIns

                        End With
                        'Use base class' ExecuteNonQuery method
                        commandSQL.ExecuteNonQuery()

                        'kill the command
                        commandSQL.Dispose()

                        ' Incremented only after ExecuteNonQuery returns. It counts update
                        ' statements that ran, not rows changed, so an update that matches no row
                        ' still counts.
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        ' Rule for the INSERT branch. Apart from the fifteen custom fields, a
                        ' column is listed only when its value is non-blank. An omitted column
                        ' gets the table's default if one is defined and NULL otherwise. So a
                        ' blank reference field ends as NULL here, as it does after an UPDATE,
                        ' only where the table defines no default for that column.
                        sSQLFields = ""
                        ' Cleared together with sSQLFields, so both lists start at the same length
                        ' and stay aligned for this record.
                        sSQLValues = ""
                        ' The opening "( " is followed directly by the field list, so the first
                        ' field appended must not start with a comma. That is why TxnID below is
                        ' added without one.
                        sSQLIns = "INSERT INTO creditmemo ( "

                        ' A fresh command for each INSERT. The existence-check command and its
                        ' @TxnID parameter are not reused for the write.
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            'IDKEY
                            If Not pCreditMemo.TxnID = "" Then
                                ' Binds the note's TxnID as text, the same value the existence
                                ' check compares against. A later run that checks for this record
                                ' finds the row and takes the UPDATE branch.
                                .Parameters.AddWithValue("@TxnID", pCreditMemo.TxnID)
                                ' TxnID is listed first and has no leading comma; every later
                                ' field prefixes its own comma in both lists.
                                sSQLFields = sSQLFields & "TxnID"
                                sSQLValues = sSQLValues & "@TxnID"
                            End If
                            If Not pCreditMemo.TimeCreated = "" Then
                                ' TimeCreated is inserted only when present. In the UPDATE branch
                                ' it is the one clause without a leading comma; here it is an
                                ' ordinary ",TimeCreated" entry.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pCreditMemo.TimeCreated))
                                sSQLFields = sSQLFields & ",TimeCreated"
                                sSQLValues = sSQLValues & ",@TimeCreated"
                            End If
                            If Not pCreditMemo.TimeModified = "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pCreditMemo.TimeModified))
                                sSQLFields = sSQLFields & ",TimeModified"
                                sSQLValues = sSQLValues & ",@TimeModified"
                            End If
                            If Not pCreditMemo.EditSequence = "" Then
                                ' EditSequence goes in as text, unparsed, and only when non-blank.
                                .Parameters.AddWithValue("@EditSequence", pCreditMemo.EditSequence)
                                sSQLFields = sSQLFields & ",EditSequence"
                                sSQLValues = sSQLValues & ",@EditSequence"
                            End If
                            If Not pCreditMemo.TxnNumber = "" Then
                                ' The same whole-number parse as in the UPDATE branch. "12"
                                ' inserts 12, while "12.0" throws and no row is added for this
                                ' note.
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(pCreditMemo.TxnNumber))
                                sSQLFields = sSQLFields & ",TxnNumber"
                                sSQLValues = sSQLValues & ",@TxnNumber"
                            End If
                            ' In the INSERT branch a blank CustomerRef_ListID is left out of the
                            ' statement rather than bound to NULL.
                            If Not pCreditMemo.CustomerRef_ListID = "" Then
                                .Parameters.AddWithValue("@CustomerRef_ListID", pCreditMemo.CustomerRef_ListID)
                                sSQLFields = sSQLFields & ",CustomerRef_ListID"
                                sSQLValues = sSQLValues & ",@CustomerRef_ListID"
                            End If
                            If Not pCreditMemo.CustomerRef_FullName = "" Then
                                ' When both halves of a reference are blank, neither column
                                ' appears in the statement, and both are left to the table's
                                ' default or NULL.
                                .Parameters.AddWithValue("@CustomerRef_FullName", pCreditMemo.CustomerRef_FullName)
                                sSQLFields = sSQLFields & ",CustomerRef_FullName"
                                sSQLValues = sSQLValues & ",@CustomerRef_FullName"
                            End If
                            If Not pCreditMemo.ClassRef_ListID = "" Then
                                .Parameters.AddWithValue("@ClassRef_ListID", pCreditMemo.ClassRef_ListID)
                                sSQLFields = sSQLFields & ",ClassRef_ListID"
                                sSQLValues = sSQLValues & ",@ClassRef_ListID"
                            End If
                            If Not pCreditMemo.ClassRef_FullName = "" Then
                                .Parameters.AddWithValue("@ClassRef_FullName", pCreditMemo.ClassRef_FullName)
                                sSQLFields = sSQLFields & ",ClassRef_FullName"
                                sSQLValues = sSQLValues & ",@ClassRef_FullName"
                            End If
                            If Not pCreditMemo.ARAccountRef_ListID = "" Then
                                .Parameters.AddWithValue("@ARAccountRef_ListID", pCreditMemo.ARAccountRef_ListID)
                                sSQLFields = sSQLFields & ",ARAccountRef_ListID"
                                sSQLValues = sSQLValues & ",@ARAccountRef_ListID"
                            End If
                            If Not pCreditMemo.ARAccountRef_FullName = "" Then
                                .Parameters.AddWithValue("@ARAccountRef_FullName", pCreditMemo.ARAccountRef_FullName)
                                sSQLFields = sSQLFields & ",ARAccountRef_FullName"
                                sSQLValues = sSQLValues & ",@ARAccountRef_FullName"
                            End If
                            If Not pCreditMemo.TemplateRef_ListID = "" Then
                                .Parameters.AddWithValue("@TemplateRef_ListID", pCreditMemo.TemplateRef_ListID)
                                sSQLFields = sSQLFields & ",TemplateRef_ListID"
                                sSQLValues = sSQLValues & ",@TemplateRef_ListID"
                            End If
                            If Not pCreditMemo.TemplateRef_FullName = "" Then
                                .Parameters.AddWithValue("@TemplateRef_FullName", pCreditMemo.TemplateRef_FullName)
                                sSQLFields = sSQLFields & ",TemplateRef_FullName"
                                sSQLValues = sSQLValues & ",@TemplateRef_FullName"
                            End If
                            If Not pCreditMemo.TxnDate = "" Then
                                ' Parsed with the same culture rules as in the UPDATE branch, so a
                                ' value that updates without error also inserts without error.
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pCreditMemo.TxnDate))
                                sSQLFields = sSQLFields & ",TxnDate"
                                sSQLValues = sSQLValues & ",@TxnDate"
                            End If
                            If Not pCreditMemo.RefNumber = "" Then
                                ' In this branch a blank RefNumber is left out of the column list,
                                ' where the UPDATE branch binds NULL. On a table with no default
                                ' for the column, both end as NULL.
                                .Parameters.AddWithValue("@RefNumber", pCreditMemo.RefNumber)
                                sSQLFields = sSQLFields & ",RefNumber"
                                sSQLValues = sSQLValues & ",@RefNumber"
                            End If
                            If Not pCreditMemo.BillAddress_Addr1 = "" Then
                                ' Each bill-address column is listed only when non-blank. A
                                ' two-line address inserts Addr1 and Addr2 and leaves the other
                                ' address columns to the table.
                                .Parameters.AddWithValue("@BillAddress_Addr1", pCreditMemo.BillAddress_Addr1)
                                sSQLFields = sSQLFields & ",BillAddress_Addr1"
                                sSQLValues = sSQLValues & ",@BillAddress_Addr1"
                            End If
                            If Not pCreditMemo.BillAddress_Addr2 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr2", pCreditMemo.BillAddress_Addr2)
                                sSQLFields = sSQLFields & ",BillAddress_Addr2"
                                sSQLValues = sSQLValues & ",@BillAddress_Addr2"
                            End If
                            If Not pCreditMemo.BillAddress_Addr3 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr3", pCreditMemo.BillAddress_Addr3)
                                sSQLFields = sSQLFields & ",BillAddress_Addr3"
                                sSQLValues = sSQLValues & ",@BillAddress_Addr3"
                            End If
                            If Not pCreditMemo.BillAddress_Addr4 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr4", pCreditMemo.BillAddress_Addr4)
                                sSQLFields = sSQLFields & ",BillAddress_Addr4"
                                sSQLValues = sSQLValues & ",@BillAddress_Addr4"
                            End If
                            If Not pCreditMemo.BillAddress_Addr5 = "" Then
                                .Parameters.AddWithValue("@BillAddress_Addr5", pCreditMemo.BillAddress_Addr5)
                                sSQLFields = sSQLFields & ",BillAddress_Addr5"
                                sSQLValues = sSQLValues & ",@BillAddress_Addr5"
                            End If
                            If Not pCreditMemo.BillAddress_City = "" Then
                                .Parameters.AddWithValue("@BillAddress_City", pCreditMemo.BillAddress_City)
                                sSQLFields = sSQLFields & ",BillAddress_City"
                                sSQLValues = sSQLValues & ",@BillAddress_City"
                            End If
                            If Not pCreditMemo.BillAddress_State = "" Then
                                .Parameters.AddWithValue("@BillAddress_State", pCreditMemo.BillAddress_State)
                                sSQLFields = sSQLFields & ",BillAddress_State"
                                sSQLValues = sSQLValues & ",@BillAddress_State"
                            End If
                            If Not pCreditMemo.BillAddress_PostalCode = "" Then
                                .Parameters.AddWithValue("@BillAddress_PostalCode", pCreditMemo.BillAddress_PostalCode)
                                sSQLFields = sSQLFields & ",BillAddress_PostalCode"
                                sSQLValues = sSQLValues & ",@BillAddress_PostalCode"
                            End If
                            If Not pCreditMemo.BillAddress_Country = "" Then
                                .Parameters.AddWithValue("@BillAddress_Country", pCreditMemo.BillAddress_Country)
                                sSQLFields = sSQLFields & ",BillAddress_Country"
                                sSQLValues = sSQLValues & ",@BillAddress_Country"
                            End If
                            If Not pCreditMemo.BillAddress_Note = "" Then
                                .Parameters.AddWithValue("@BillAddress_Note", pCreditMemo.BillAddress_Note)
                                sSQLFields = sSQLFields & ",BillAddress_Note"
                                sSQLValues = sSQLValues & ",@BillAddress_Note"
                            End If
                            If Not pCreditMemo.ShipAddress_Addr1 = "" Then
                                ' The ship address follows the same per-column rule as the bill
                                ' address. Each non-blank part adds one name and one placeholder.
                                .Parameters.AddWithValue("@ShipAddress_Addr1", pCreditMemo.ShipAddress_Addr1)
                                sSQLFields = sSQLFields & ",ShipAddress_Addr1"
                                sSQLValues = sSQLValues & ",@ShipAddress_Addr1"
                            End If
                            If Not pCreditMemo.ShipAddress_Addr2 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr2", pCreditMemo.ShipAddress_Addr2)
                                sSQLFields = sSQLFields & ",ShipAddress_Addr2"
                                sSQLValues = sSQLValues & ",@ShipAddress_Addr2"
                            End If
                            If Not pCreditMemo.ShipAddress_Addr3 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr3", pCreditMemo.ShipAddress_Addr3)
                                sSQLFields = sSQLFields & ",ShipAddress_Addr3"
                                sSQLValues = sSQLValues & ",@ShipAddress_Addr3"
                            End If
                            If Not pCreditMemo.ShipAddress_Addr4 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr4", pCreditMemo.ShipAddress_Addr4)
                                sSQLFields = sSQLFields & ",ShipAddress_Addr4"
                                sSQLValues = sSQLValues & ",@ShipAddress_Addr4"
                            End If
                            If Not pCreditMemo.ShipAddress_Addr5 = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Addr5", pCreditMemo.ShipAddress_Addr5)
                                sSQLFields = sSQLFields & ",ShipAddress_Addr5"
                                sSQLValues = sSQLValues & ",@ShipAddress_Addr5"
                            End If
                            If Not pCreditMemo.ShipAddress_City = "" Then
                                .Parameters.AddWithValue("@ShipAddress_City", pCreditMemo.ShipAddress_City)
                                sSQLFields = sSQLFields & ",ShipAddress_City"
                                sSQLValues = sSQLValues & ",@ShipAddress_City"
                            End If
                            If Not pCreditMemo.ShipAddress_State = "" Then
                                .Parameters.AddWithValue("@ShipAddress_State", pCreditMemo.ShipAddress_State)
                                sSQLFields = sSQLFields & ",ShipAddress_State"
                                sSQLValues = sSQLValues & ",@ShipAddress_State"
                            End If
                            If Not pCreditMemo.ShipAddress_PostalCode = "" Then
                                .Parameters.AddWithValue("@ShipAddress_PostalCode", pCreditMemo.ShipAddress_PostalCode)
                                sSQLFields = sSQLFields & ",ShipAddress_PostalCode"
                                sSQLValues = sSQLValues & ",@ShipAddress_PostalCode"
                            End If
                            If Not pCreditMemo.ShipAddress_Country = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Country", pCreditMemo.ShipAddress_Country)
                                sSQLFields = sSQLFields & ",ShipAddress_Country"
                                sSQLValues = sSQLValues & ",@ShipAddress_Country"
                            End If
                            If Not pCreditMemo.ShipAddress_Note = "" Then
                                .Parameters.AddWithValue("@ShipAddress_Note", pCreditMemo.ShipAddress_Note)
                                sSQLFields = sSQLFields & ",ShipAddress_Note"
                                sSQLValues = sSQLValues & ",@ShipAddress_Note"
                            End If
                            If Not pCreditMemo.IsPending = "" Then
                                ' Same "True"/"False" parse as in the UPDATE branch. A flag that
                                ' cannot be read ends this record before the insert runs, so
                                ' gRowsAdded does not count it.
                                .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(pCreditMemo.IsPending))
                                sSQLFields = sSQLFields & ",IsPending"
                                sSQLValues = sSQLValues & ",@IsPending"
                            End If
                            If Not pCreditMemo.PONumber = "" Then
                                .Parameters.AddWithValue("@PONumber", pCreditMemo.PONumber)
                                sSQLFields = sSQLFields & ",PONumber"
                                sSQLValues = sSQLValues & ",@PONumber"
                            End If
                            If Not pCreditMemo.TermsRef_ListID = "" Then
                                .Parameters.AddWithValue("@TermsRef_ListID", pCreditMemo.TermsRef_ListID)
                                sSQLFields = sSQLFields & ",TermsRef_ListID"
                                sSQLValues = sSQLValues & ",@TermsRef_ListID"
                            End If
                            If Not pCreditMemo.TermsRef_FullName = "" Then
                                .Parameters.AddWithValue("@TermsRef_FullName", pCreditMemo.TermsRef_FullName)
                                sSQLFields = sSQLFields & ",TermsRef_FullName"
                                sSQLValues = sSQLValues & ",@TermsRef_FullName"
                            End If
                            If Not pCreditMemo.DueDate = "" Then
                                ' DueDate is inserted only when present, and parsed with the
                                ' current culture.
                                .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(pCreditMemo.DueDate))
                                sSQLFields = sSQLFields & ",DueDate"
                                sSQLValues = sSQLValues & ",@DueDate"
                            End If
                            If Not pCreditMemo.SalesRepRef_ListID = "" Then
                                .Parameters.AddWithValue("@SalesRepRef_ListID", pCreditMemo.SalesRepRef_ListID)
                                sSQLFields = sSQLFields & ",SalesRepRef_ListID"
                                sSQLValues = sSQLValues & ",@SalesRepRef_ListID"
                            End If
                            If Not pCreditMemo.SalesRepRef_FullName = "" Then
                                .Parameters.AddWithValue("@SalesRepRef_FullName", pCreditMemo.SalesRepRef_FullName)
                                sSQLFields = sSQLFields & ",SalesRepRef_FullName"
                                sSQLValues = sSQLValues & ",@SalesRepRef_FullName"
                            End If
                            If Not pCreditMemo.FOB = "" Then
                                .Parameters.AddWithValue("@FOB", pCreditMemo.FOB)
                                sSQLFields = sSQLFields & ",FOB"
                                sSQLValues = sSQLValues & ",@FOB"
                            End If
                            If Not pCreditMemo.ShipDate = "" Then
                                .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(pCreditMemo.ShipDate))
                                sSQLFields = sSQLFields & ",ShipDate"
                                sSQLValues = sSQLValues & ",@ShipDate"
                            End If
                            If Not pCreditMemo.ShipMethodRef_ListID = "" Then
                                .Parameters.AddWithValue("@ShipMethodRef_ListID", pCreditMemo.ShipMethodRef_ListID)
                                sSQLFields = sSQLFields & ",ShipMethodRef_ListID"
                                sSQLValues = sSQLValues & ",@ShipMethodRef_ListID"
                            End If
                            If Not pCreditMemo.ShipMethodRef_FullName = "" Then
                                .Parameters.AddWithValue("@ShipMethodRef_FullName", pCreditMemo.ShipMethodRef_FullName)
                                sSQLFields = sSQLFields & ",ShipMethodRef_FullName"
                                sSQLValues = sSQLValues & ",@ShipMethodRef_FullName"
                            End If
                            If Not pCreditMemo.Subtotal = "" Then
                                ' The amount is parsed before the statement runs, so an unreadable
                                ' amount means no row at all, not a row with a missing amount.
                                .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(pCreditMemo.Subtotal))
                                sSQLFields = sSQLFields & ",Subtotal"
                                sSQLValues = sSQLValues & ",@Subtotal"
                            End If
                            If Not pCreditMemo.ItemSalesTaxRef_ListID = "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", pCreditMemo.ItemSalesTaxRef_ListID)
                                sSQLFields = sSQLFields & ",ItemSalesTaxRef_ListID"
                                sSQLValues = sSQLValues & ",@ItemSalesTaxRef_ListID"
                            End If
                            If Not pCreditMemo.ItemSalesTaxRef_FullName = "" Then
                                .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", pCreditMemo.ItemSalesTaxRef_FullName)
                                sSQLFields = sSQLFields & ",ItemSalesTaxRef_FullName"
                                sSQLValues = sSQLValues & ",@ItemSalesTaxRef_FullName"
                            End If
                            If Not pCreditMemo.SalesTaxPercentage = "" Then
                                .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(pCreditMemo.SalesTaxPercentage))
                                sSQLFields = sSQLFields & ",SalesTaxPercentage"
                                sSQLValues = sSQLValues & ",@SalesTaxPercentage"
                            End If
                            If Not pCreditMemo.SalesTaxTotal = "" Then
                                .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(pCreditMemo.SalesTaxTotal))
                                sSQLFields = sSQLFields & ",SalesTaxTotal"
                                sSQLValues = sSQLValues & ",@SalesTaxTotal"
                            End If
                            If Not pCreditMemo.TotalAmount = "" Then
                                ' TotalAmount is inserted as received. It is not computed from the
                                ' lines or checked against Subtotal plus tax.
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pCreditMemo.TotalAmount))
                                sSQLFields = sSQLFields & ",TotalAmount"
                                sSQLValues = sSQLValues & ",@TotalAmount"
                            End If
                            If Not pCreditMemo.CreditRemaining = "" Then
                                .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(pCreditMemo.CreditRemaining))
                                sSQLFields = sSQLFields & ",CreditRemaining"
                                sSQLValues = sSQLValues & ",@CreditRemaining"
                            End If
                            If Not pCreditMemo.CurrencyRef_ListID = "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", pCreditMemo.CurrencyRef_ListID)
                                sSQLFields = sSQLFields & ",CurrencyRef_ListID"
                                sSQLValues = sSQLValues & ",@CurrencyRef_ListID"
                            End If
                            If Not pCreditMemo.CurrencyRef_FullName = "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", pCreditMemo.CurrencyRef_FullName)
                                sSQLFields = sSQLFields & ",CurrencyRef_FullName"
                                sSQLValues = sSQLValues & ",@CurrencyRef_FullName"
                            End If
                            If Not pCreditMemo.ExchangeRate = "" Then
                                ' ExchangeRate goes in as Decimal and is omitted when blank.
                                ' Nothing here defaults it to 1.
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(pCreditMemo.ExchangeRate))
                                sSQLFields = sSQLFields & ",ExchangeRate"
                                sSQLValues = sSQLValues & ",@ExchangeRate"
                            End If
                            If Not pCreditMemo.CreditRemainingInHomeCurrency = "" Then
                                .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(pCreditMemo.CreditRemainingInHomeCurrency))
                                sSQLFields = sSQLFields & ",CreditRemainingInHomeCurrency"
                                sSQLValues = sSQLValues & ",@CreditRemainingInHomeCurrency"
                            End If
                            If Not pCreditMemo.Memo = "" Then
                                ' The same pairing as the UPDATE branch: column [Memo] with
                                ' parameter @FooMemo. The bracketed name and the placeholder must
                                ' stay at the same position in their lists.
                                .Parameters.AddWithValue("@FooMemo", pCreditMemo.Memo)
                                sSQLFields = sSQLFields & ",[Memo]"
                                sSQLValues = sSQLValues & ",@FooMemo"
                            End If
                            If Not pCreditMemo.CustomerMsgRef_ListID = "" Then
                                .Parameters.AddWithValue("@CustomerMsgRef_ListID", pCreditMemo.CustomerMsgRef_ListID)
                                sSQLFields = sSQLFields & ",CustomerMsgRef_ListID"
                                sSQLValues = sSQLValues & ",@CustomerMsgRef_ListID"
                            End If
                            If Not pCreditMemo.CustomerMsgRef_FullName = "" Then
                                .Parameters.AddWithValue("@CustomerMsgRef_FullName", pCreditMemo.CustomerMsgRef_FullName)
                                sSQLFields = sSQLFields & ",CustomerMsgRef_FullName"
                                sSQLValues = sSQLValues & ",@CustomerMsgRef_FullName"
                            End If
                            If Not pCreditMemo.IsToBePrinted = "" Then
                                ' Bound as bit, and listed only when the source gives a value.
                                .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(pCreditMemo.IsToBePrinted))
                                sSQLFields = sSQLFields & ",IsToBePrinted"
                                sSQLValues = sSQLValues & ",@IsToBePrinted"
                            End If
                            If Not pCreditMemo.IsToBeEmailed = "" Then
                                .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(pCreditMemo.IsToBeEmailed))
                                sSQLFields = sSQLFields & ",IsToBeEmailed"
                                sSQLValues = sSQLValues & ",@IsToBeEmailed"
                            End If
                            If Not pCreditMemo.IsTaxIncluded = "" Then
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(pCreditMemo.IsTaxIncluded))
                                sSQLFields = sSQLFields & ",IsTaxIncluded"
                                sSQLValues = sSQLValues & ",@IsTaxIncluded"
                            End If
                            If Not pCreditMemo.CustSalesTaxCodeRef_ListID = "" Then
                                ' Listed only when present, like every non-custom column in this
                                ' branch. Only the UPDATE branch treats this pair differently from
                                ' the other references.
                                .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", pCreditMemo.CustSalesTaxCodeRef_ListID)
                                sSQLFields = sSQLFields & ",CustSalesTaxCodeRef_ListID"
                                sSQLValues = sSQLValues & ",@CustSalesTaxCodeRef_ListID"
                            End If
                            If Not pCreditMemo.CustSalesTaxCodeRef_FullName = "" Then
                                .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", pCreditMemo.CustSalesTaxCodeRef_FullName)
                                sSQLFields = sSQLFields & ",CustSalesTaxCodeRef_FullName"
                                sSQLValues = sSQLValues & ",@CustSalesTaxCodeRef_FullName"
                            End If
                            If Not pCreditMemo.Other = "" Then
                                .Parameters.AddWithValue("@Other", pCreditMemo.Other)
                                sSQLFields = sSQLFields & ",Other"
                                sSQLValues = sSQLValues & ",@Other"
                            End If
                            If Not pCreditMemo.ExternalGUID = "" Then
                                ' Inserted as text, unparsed, exactly as the source gave it.
                                .Parameters.AddWithValue("@ExternalGUID", pCreditMemo.ExternalGUID)
                                sSQLFields = sSQLFields & ",ExternalGUID"
                                sSQLValues = sSQLValues & ",@ExternalGUID"
                            End If
                            'Since new record then can dump any blank user data fields
                            If Not pCreditMemo.CustomField1 = "" Then
                                ' In this branch the custom fields are the only columns bound to
                                ' NULL explicitly. Every other blank field is simply left out of
                                ' the list.
                                .Parameters.AddWithValue("@CustomField1", pCreditMemo.CustomField1)
                            Else
                                .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                            End If
                            ' Listed outside the If, so every insert names all fifteen custom
                            ' fields.
                            sSQLFields = sSQLFields & ",CustomField1"
                            ' Keeps the value list aligned with the field list for this custom
                            ' field. Both lines run whether or not the field is blank.
                            sSQLValues = sSQLValues & ",@CustomField1"
                            If Not pCreditMemo.CustomField2 = "" Then
                                .Parameters.AddWithValue("@CustomField2", pCreditMemo.CustomField2)
                            Else
                                .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField2"
                            sSQLValues = sSQLValues & ",@CustomField2"
                            If Not pCreditMemo.CustomField3 = "" Then
                                .Parameters.AddWithValue("@CustomField3", pCreditMemo.CustomField3)
                            Else
                                .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField3"
                            sSQLValues = sSQLValues & ",@CustomField3"
                            If Not pCreditMemo.CustomField4 = "" Then
                                .Parameters.AddWithValue("@CustomField4", pCreditMemo.CustomField4)
                            Else
                                .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField4"
                            sSQLValues = sSQLValues & ",@CustomField4"
                            If Not pCreditMemo.CustomField5 = "" Then
                                .Parameters.AddWithValue("@CustomField5", pCreditMemo.CustomField5)
                            Else
                                .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField5"
                            sSQLValues = sSQLValues & ",@CustomField5"
                            If Not pCreditMemo.CustomField6 = "" Then
                                .Parameters.AddWithValue("@CustomField6", pCreditMemo.CustomField6)
                            Else
                                .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField6"
                            sSQLValues = sSQLValues & ",@CustomField6"
                            If Not pCreditMemo.CustomField7 = "" Then
                                .Parameters.AddWithValue("@CustomField7", pCreditMemo.CustomField7)
                            Else
                                .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField7"
                            sSQLValues = sSQLValues & ",@CustomField7"
                            If Not pCreditMemo.CustomField8 = "" Then
                                .Parameters.AddWithValue("@CustomField8", pCreditMemo.CustomField8)
                            Else
                                .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField8"
                            sSQLValues = sSQLValues & ",@CustomField8"
                            If Not pCreditMemo.CustomField9 = "" Then
                                .Parameters.AddWithValue("@CustomField9", pCreditMemo.CustomField9)
                            Else
                                .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField9"
                            sSQLValues = sSQLValues & ",@CustomField9"
                            If Not pCreditMemo.CustomField10 = "" Then
                                .Parameters.AddWithValue("@CustomField10", pCreditMemo.CustomField10)
                            Else
                                .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField10"
                            sSQLValues = sSQLValues & ",@CustomField10"
                            If Not pCreditMemo.CustomField11 = "" Then
                                .Parameters.AddWithValue("@CustomField11", pCreditMemo.CustomField11)
                            Else
                                .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField11"
                            sSQLValues = sSQLValues & ",@CustomField11"
                            If Not pCreditMemo.CustomField12 = "" Then
                                .Parameters.AddWithValue("@CustomField12", pCreditMemo.CustomField12)
                            Else
                                .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField12"
                            sSQLValues = sSQLValues & ",@CustomField12"
                            If Not pCreditMemo.CustomField13 = "" Then
                                .Parameters.AddWithValue("@CustomField13", pCreditMemo.CustomField13)
                            Else
                                .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField13"
                            sSQLValues = sSQLValues & ",@CustomField13"
                            If Not pCreditMemo.CustomField14 = "" Then
                                .Parameters.AddWithValue("@CustomField14", pCreditMemo.CustomField14)
                            Else
                                .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField14"
                            sSQLValues = sSQLValues & ",@CustomField14"
                            If Not pCreditMemo.CustomField15 = "" Then
                                .Parameters.AddWithValue("@CustomField15", pCreditMemo.CustomField15)
                            Else
                                .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                            End If
                            sSQLFields = sSQLFields & ",CustomField15"
                            ' After this, the column count is the number of non-blank fields
                            ' before the custom fields plus fifteen. With only TxnID set, that
                            ' gives sixteen columns and sixteen placeholders.
                            sSQLValues = sSQLValues & ",@CustomField15"
                            If Not pCreditMemo.UserData = "" Then
                                ' Appended last when present. A blank UserData leaves the column
                                ' to the table.
                                .Parameters.AddWithValue("@UserData", pCreditMemo.UserData)
                                sSQLFields = sSQLFields & ",UserData"
                                sSQLValues = sSQLValues & ",@UserData"
                            End If
                            ' Worked example: if only TxnID and RefNumber are non-blank, the
                            ' statement is "INSERT INTO creditmemo (
                            ' TxnID,RefNumber,CustomField1,...,CustomField15 ) VALUES (
                            ' @TxnID,@RefNumber,@CustomField1,...,@CustomField15 )". The fifteen
                            ' custom fields always appear, bound to NULL when blank.
                            sSQLIns = sSQLIns & sSQLFields & " ) VALUES ( " & sSQLValues & " )"

                            ' oConnSQL is shared by every command in this method. It is assigned
                            ' here, not opened; the connection must already be open before the
                            ' method runs.
                            .Connection = oConnSQL

                            ' Plain SQL text, as in the UPDATE branch.
                            .CommandType = Data.CommandType.Text

                            ' The finished INSERT. Its placeholders match the parameters added
                            ' above one for one.
                            .CommandText = sSQLIns

                        End With


                        'Use base class' ExecuteNonQuery method
                        commandSQL.ExecuteNonQuery()

                        'kill the command
                        commandSQL.Dispose()

                        ' Counts insert statements that ran; a record that throws before this line
                        ' is not counted.
                        gRowsAdded = gRowsAdded + 1
                    End If

                    ' Reports inserts plus updates so far against gtotalRecord; after 3 inserts
                    ' and 2 updates it reports 5. A record that fails before this line raises no
                    ' RecordEvent.
                    RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                    ' Totals grow only for records that reached this line. A parent whose own
                    ' write failed adds nothing to them, though the child passes below still write
                    ' its children.
                    nTotalLinkedTxnReceived = nTotalLinkedTxnReceived + pCreditMemo.linkedTxnList.Count
                    ' Only lines directly under the note are counted. Lines inside groups are not
                    ' counted by any of these totals.
                    nTotalCreditMemoLineRetReceived = nTotalCreditMemoLineRetReceived + pCreditMemo.creditMemoLineRetList.Count
                    ' Adds the number of groups only, whatever the number of lines inside them.
                    nTotalCreditMemoLineGroupRetReceived = nTotalCreditMemoLineGroupRetReceived + pCreditMemo.creditMemoLineGroupRetList.Count

                Catch ex As Exception
                    ' The log line carries the TxnID and the SQL text built so far. The text shows
                    ' parameter names but not their values. When the failure came from converting
                    ' a field, the text stops just before that field's clause.
                    glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & pCreditMemo.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                    ' One entry per failing record, filed under TableNameQB.
                    NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                End Try
            Next
        Finally
        End Try

        'Now add all the child records

        If gSupportSubTablesPopulate Then
            'Add LinkedTxn records
            Try
                ' Each child table gets its own pass over the whole list, so every parent is
                ' visited three times. All linkedtxnret rows are written before any
                ' creditmemolineret row.
                For Each pCreditMemoList As CreditMemo In _creditMemoList
                    ' A parent with no linked transactions is skipped entirely, including the
                    ' delete, so rows already stored for it in linkedtxnret stay as they are.
                    If pCreditMemoList.linkedTxnList.Count > 0 Then
                        ' One Try for each parent. A failure on any linked transaction stops this
                        ' parent's list at that row, keeps the rows already inserted for it, and
                        ' lets the loop carry on with the next parent.
                        Try
                            ' Checked once per parent, before the delete. A cancel therefore never
                            ' falls between deleting a parent's old rows and inserting its new
                            ' ones.
                            If gCancel Then
                                ' Fires between parents, when every linked transaction of the
                                ' earlier parents is already stored.
                                RaiseEvent CancelEvent()
                                ' Leaves the method, so the second and third child passes do not
                                ' run at all after a cancel here.
                                Exit Sub
                            End If

                            'Delete any existing child records associated with this parent idkey so that we do not get a key violation when we try to add a record that already exists
                            DeleteChildRecordFromDB("linkedtxnret", pCreditMemoList.TxnID)

                            ' Names the child table for the caller. The matching
                            ' ChildTableEvent("") after the loop is not raised when an insert
                            ' throws.
                            RaiseEvent ChildTableEvent("LinkedTxn")

                            ' Raised once for each parent that has linked transactions, before its
                            ' first row is written.
                            RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                            ' Restarts at 1 for each parent.
                            Dim nChildCounter As Long = 0

                            ' Linked transactions are inserted in list order, one statement per
                            ' row.
                            For Each pLinkedTxn As LinkedTxn In pCreditMemoList.linkedTxnList

                                ' Worked example: parent A with 2 linked transactions and parent B
                                ' with 3 give a total of 5. The events read 1 of 5, 2 of 5, then 1
                                ' of 5, 2 of 5, 3 of 5.
                                nChildCounter = nChildCounter + 1
                                ' Raised before the insert, so the count includes the row being
                                ' written even if that insert then fails.
                                RaiseEvent ChildRecordEvent(nChildCounter, nTotalLinkedTxnReceived)

                                ' Both lists are emptied for each child row, because the same
                                ' variables still hold the previous row's statement.
                                sSQLFields = ""
                                sSQLValues = ""
                                ' The statement starts fresh for every child row, and this text is
                                ' what the catch below logs if the row fails.
                                sSQLIns = "INSERT INTO linkedtxnret ( "

                                ' A new command for each row, so parameters from the previous
                                ' linked transaction are never carried into this one.
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    'IDKEY
                                    If Not pLinkedTxn.TxnID = "" Then
                                        ' This is the child object's own TxnID field, bound as it
                                        ' stands. The link to the parent is written through
                                        ' PARENT_IDKEY further down, while the delete above used
                                        ' the parent's TxnID.
                                        .Parameters.AddWithValue("@TxnID", pLinkedTxn.TxnID)
                                        sSQLFields = sSQLFields & "TxnID"
                                        sSQLValues = sSQLValues & "@TxnID"
                                    End If
                                    If Not pLinkedTxn.TxnType = "" Then
                                        ' TxnType is stored as text exactly as received, and only
                                        ' when present.
                                        .Parameters.AddWithValue("@TxnType", pLinkedTxn.TxnType)
                                        sSQLFields = sSQLFields & ",TxnType"
                                        sSQLValues = sSQLValues & ",@TxnType"
                                    End If
                                    If Not pLinkedTxn.TxnDate = "" Then
                                        ' Same culture and 1753 limits as the credit note's dates.
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pLinkedTxn.TxnDate))
                                        sSQLFields = sSQLFields & ",TxnDate"
                                        sSQLValues = sSQLValues & ",@TxnDate"
                                    End If
                                    If Not pLinkedTxn.RefNumber = "" Then
                                        .Parameters.AddWithValue("@RefNumber", pLinkedTxn.RefNumber)
                                        sSQLFields = sSQLFields & ",RefNumber"
                                        sSQLValues = sSQLValues & ",@RefNumber"
                                    End If
                                    If Not pLinkedTxn.LinkType = "" Then
                                        ' LinkType is stored as text and omitted when blank.
                                        .Parameters.AddWithValue("@LinkType", pLinkedTxn.LinkType)
                                        sSQLFields = sSQLFields & ",LinkType"
                                        sSQLValues = sSQLValues & ",@LinkType"
                                    End If
                                    If Not pLinkedTxn.Amount = "" Then
                                        ' Parsed with the current culture, as for the credit
                                        ' note's amounts.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(pLinkedTxn.Amount))
                                        sSQLFields = sSQLFields & ",Amount"
                                        sSQLValues = sSQLValues & ",@Amount"
                                    End If
                                    'PARENT_IDKEY
                                    If Not pLinkedTxn.PARENT_IDKEY = "" Then
                                        ' PARENT_IDKEY is taken from the child object, not from
                                        ' the loop's parent. A child whose PARENT_IDKEY is blank
                                        ' is inserted without that column.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", pLinkedTxn.PARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    'Seq Num
                                    If Not pLinkedTxn.SeqNum = -1 Then
                                        ' Sent as text such as "3"; SQL Server converts it to the
                                        ' column's type when the statement runs.
                                        .Parameters.AddWithValue("@SeqNum", pLinkedTxn.SeqNum.ToString)
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sSQLValues = sSQLValues & ",@SeqNum"
                                    End If
                                    ' Example: with TxnID, TxnType, Amount, PARENT_IDKEY and
                                    ' SeqNum set, this gives "INSERT INTO linkedtxnret (
                                    ' TxnID,TxnType,Amount,PARENT_IDKEY,SeqNum ) VALUES (
                                    ' @TxnID,@TxnType,@Amount,@PARENT_IDKEY,@SeqNum )".
                                    sSQLIns = sSQLIns & sSQLFields & " ) VALUES ( " & sSQLValues & " )"

                                    .Connection = oConnSQL

                                    .CommandType = Data.CommandType.Text

                                    ' The finished INSERT text for this linked transaction.
                                    .CommandText = sSQLIns

                                End With

                                'Use base class' ExecuteNonQuery method
                                commandSQL.ExecuteNonQuery()

                                'kill the command
                                commandSQL.Dispose()
                            Next

                            ' Clears the child-table name for the caller once this parent's rows
                            ' are in.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' Logs the parent's TxnID, not the child's, together with the
                            ' statement of the child row that failed.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & pCreditMemoList.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                            ' Filed under the same label as first-pass errors, so the error entry
                            ' alone does not say which child table failed. The log line above
                            ' carries the statement text, which names the table.
                            NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                        End Try
                    End If
                Next
                ' Zeroed when the pass ends. The variable is read only inside this pass, so
                ' nothing later in the method sees the reset value.
                nTotalLinkedTxnReceived = 0 'reset
            Finally
            End Try

            'Add CreditMemoLineRet records
            Try
                ' Second pass: lines directly under the credit note. Lines inside groups are
                ' written in the third pass.
                For Each pCreditMemoList As CreditMemo In _creditMemoList
                    ' A parent with no ungrouped lines is skipped, including the delete below.
                    If pCreditMemoList.creditMemoLineRetList.Count > 0 Then
                        ' One Try for each parent, as in the first child pass. A failed line ends
                        ' only this parent's ungrouped lines.
                        Try
                            ' Checked once per parent, before its delete, so a cancel never falls
                            ' between removing this parent's old lines and writing its new ones.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                ' Leaves the method, so the group pass does not run either.
                                Exit Sub
                            End If

                            'Delete any existing child records associated with this parent idkey so that we do not get a key violation when we try to add a record that already exists
                            DeleteChildRecordFromDB("creditmemolineret", pCreditMemoList.TxnID)

                            ' Raised before the first line is inserted. The matching empty name
                            ' follows the last line of this parent.
                            RaiseEvent ChildTableEvent("CreditMemoLineRet")

                            ' Raised once for each parent that has ungrouped lines.
                            RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")

                            ' Starts at 0 for each parent and counts 1, 2 and so on through its
                            ' lines.
                            Dim nChildCounter As Long = 0

                            ' Only creditMemoLineRetList is walked here. Lines inside groups are
                            ' written in the third pass.
                            For Each pCreditMemoLineRet As CreditMemoLineRet In pCreditMemoList.creditMemoLineRetList

                                ' Example: with totals from notes holding 2 and 4 ungrouped lines,
                                ' the events read 1 of 6, 2 of 6, then 1 of 6 through 4 of 6.
                                nChildCounter = nChildCounter + 1
                                ' Counts ungrouped lines only; restarts at 1 for each parent.
                                RaiseEvent ChildRecordEvent(nChildCounter, nTotalCreditMemoLineRetReceived)

                                sSQLFields = ""
                                sSQLValues = ""
                                ' creditmemolineret is also the table that receives the grouped
                                ' lines in the third pass.
                                sSQLIns = "INSERT INTO creditmemolineret ( "

                                ' A new command for each line. No parameter from the previous line
                                ' carries over.
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    'IDKEY
                                    If Not pCreditMemoLineRet.TxnLineID = "" Then
                                        ' The line's own TxnLineID, placed first in the column
                                        ' list without a leading comma.
                                        .Parameters.AddWithValue("@TxnLineID", pCreditMemoLineRet.TxnLineID)
                                        sSQLFields = sSQLFields & "TxnLineID"
                                        sSQLValues = sSQLValues & "@TxnLineID"
                                    End If
                                    If Not pCreditMemoLineRet.ItemRef_ListID = "" Then
                                        ' The item reference halves are listed independently and
                                        ' omitted when blank.
                                        .Parameters.AddWithValue("@ItemRef_ListID", pCreditMemoLineRet.ItemRef_ListID)
                                        sSQLFields = sSQLFields & ",ItemRef_ListID"
                                        sSQLValues = sSQLValues & ",@ItemRef_ListID"
                                    End If
                                    If Not pCreditMemoLineRet.ItemRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", pCreditMemoLineRet.ItemRef_FullName)
                                        sSQLFields = sSQLFields & ",ItemRef_FullName"
                                        sSQLValues = sSQLValues & ",@ItemRef_FullName"
                                    End If
                                    If Not pCreditMemoLineRet.Desc = "" Then
                                        ' DESC is a T-SQL keyword, so the column has to be
                                        ' bracketed as [Desc] in the field list. The parameter is
                                        ' named @FooDesc; column and parameter are paired only by
                                        ' their position in the two lists.
                                        .Parameters.AddWithValue("@FooDesc", pCreditMemoLineRet.Desc)
                                        sSQLFields = sSQLFields & ",[Desc]"
                                        sSQLValues = sSQLValues & ",@FooDesc"
                                    End If
                                    If Not pCreditMemoLineRet.Quantity = "" Then
                                        ' Parsed with the current culture, as for the other
                                        ' decimals.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(pCreditMemoLineRet.Quantity))
                                        ' Quantity is parsed as Decimal with the current culture.
                                        ' "1,200.50" reads as 1200.50 where "," groups thousands
                                        ' and "." marks decimals.
                                        sSQLFields = sSQLFields & ",Quantity"
                                        sSQLValues = sSQLValues & ",@Quantity"
                                    End If
                                    If Not pCreditMemoLineRet.UnitOfMeasure = "" Then
                                        ' UnitOfMeasure is stored as text and omitted when blank.
                                        .Parameters.AddWithValue("@UnitOfMeasure", pCreditMemoLineRet.UnitOfMeasure)
                                        sSQLFields = sSQLFields & ",UnitOfMeasure"
                                        sSQLValues = sSQLValues & ",@UnitOfMeasure"
                                    End If
                                    If Not pCreditMemoLineRet.OverrideUOMSetRef_ListID = "" Then
                                        ' OverrideUOMSetRef is a reference pair handled one column
                                        ' at a time.
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", pCreditMemoLineRet.OverrideUOMSetRef_ListID)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                        sSQLValues = sSQLValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If Not pCreditMemoLineRet.OverrideUOMSetRef_FullName = "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", pCreditMemoLineRet.OverrideUOMSetRef_FullName)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                        sSQLValues = sSQLValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If Not pCreditMemoLineRet.Rate = "" Then
                                        ' Rate and RatePercent are each written when present;
                                        ' nothing here requires that only one of them is set.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(pCreditMemoLineRet.Rate))
                                        ' Rate is parsed as Decimal and listed only when present.
                                        sSQLFields = sSQLFields & ",Rate"
                                        sSQLValues = sSQLValues & ",@Rate"
                                    End If
                                    If Not pCreditMemoLineRet.RatePercent = "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(pCreditMemoLineRet.RatePercent))
                                        ' Stored as the number given: "10" is written as 10, not
                                        ' as 0.10.
                                        sSQLFields = sSQLFields & ",RatePercent"
                                        sSQLValues = sSQLValues & ",@RatePercent"
                                    End If
                                    If Not pCreditMemoLineRet.ClassRef_ListID = "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", pCreditMemoLineRet.ClassRef_ListID)
                                        ' The line's class reference is separate from the note's
                                        ' ClassRef written in the first pass.
                                        sSQLFields = sSQLFields & ",ClassRef_ListID"
                                        sSQLValues = sSQLValues & ",@ClassRef_ListID"
                                    End If
                                    If Not pCreditMemoLineRet.ClassRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", pCreditMemoLineRet.ClassRef_FullName)
                                        sSQLFields = sSQLFields & ",ClassRef_FullName"
                                        sSQLValues = sSQLValues & ",@ClassRef_FullName"
                                    End If
                                    If Not pCreditMemoLineRet.Amount = "" Then
                                        ' Stored as received. It is not recomputed from Quantity
                                        ' times Rate.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(pCreditMemoLineRet.Amount))
                                        sSQLFields = sSQLFields & ",Amount"
                                        sSQLValues = sSQLValues & ",@Amount"
                                    End If
                                    If Not pCreditMemoLineRet.TaxAmount = "" Then
                                        ' TaxAmount uses the same Decimal parse and is omitted
                                        ' when blank.
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(pCreditMemoLineRet.TaxAmount))
                                        sSQLFields = sSQLFields & ",TaxAmount"
                                        sSQLValues = sSQLValues & ",@TaxAmount"
                                    End If
                                    If Not pCreditMemoLineRet.InvSiteRef_ListID = "" Then
                                        ' InvSiteRef is a pair of text columns, each listed only
                                        ' when present.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", pCreditMemoLineRet.InvSiteRef_ListID)
                                        sSQLFields = sSQLFields & ",InvSiteRef_ListID"
                                        sSQLValues = sSQLValues & ",@InvSiteRef_ListID"
                                    End If
                                    If Not pCreditMemoLineRet.InvSiteRef_FullName = "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", pCreditMemoLineRet.InvSiteRef_FullName)
                                        sSQLFields = sSQLFields & ",InvSiteRef_FullName"
                                        sSQLValues = sSQLValues & ",@InvSiteRef_FullName"
                                    End If
                                    If Not pCreditMemoLineRet.InvSiteLocRef_ListID = "" Then
                                        ' InvSiteLocRef follows the same per-column rule as
                                        ' InvSiteRef.
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", pCreditMemoLineRet.InvSiteLocRef_ListID)
                                        sSQLFields = sSQLFields & ",InvSiteLocRef_ListID"
                                        sSQLValues = sSQLValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If Not pCreditMemoLineRet.InvSiteLocRef_FullName = "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", pCreditMemoLineRet.InvSiteLocRef_FullName)
                                        sSQLFields = sSQLFields & ",InvSiteLocRef_FullName"
                                        sSQLValues = sSQLValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    If Not pCreditMemoLineRet.SerialNumber = "" Then
                                        ' SerialNumber is stored as text, unparsed.
                                        .Parameters.AddWithValue("@SerialNumber", pCreditMemoLineRet.SerialNumber)
                                        sSQLFields = sSQLFields & ",SerialNumber"
                                        sSQLValues = sSQLValues & ",@SerialNumber"
                                    End If
                                    If Not pCreditMemoLineRet.LotNumber = "" Then
                                        ' LotNumber is stored as text, unparsed.
                                        .Parameters.AddWithValue("@LotNumber", pCreditMemoLineRet.LotNumber)
                                        sSQLFields = sSQLFields & ",LotNumber"
                                        sSQLValues = sSQLValues & ",@LotNumber"
                                    End If
                                    If Not pCreditMemoLineRet.ServiceDate = "" Then
                                        ' Same culture and 1753 limits as the other dates.
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(pCreditMemoLineRet.ServiceDate))
                                        sSQLFields = sSQLFields & ",ServiceDate"
                                        sSQLValues = sSQLValues & ",@ServiceDate"
                                    End If
                                    If Not pCreditMemoLineRet.SalesTaxCodeRef_ListID = "" Then
                                        ' The line's sales-tax code reference, each half listed
                                        ' only when non-blank.
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", pCreditMemoLineRet.SalesTaxCodeRef_ListID)
                                        sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                                        sSQLValues = sSQLValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If Not pCreditMemoLineRet.SalesTaxCodeRef_FullName = "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", pCreditMemoLineRet.SalesTaxCodeRef_FullName)
                                        sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                                        sSQLValues = sSQLValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If Not pCreditMemoLineRet.IsTaxable = "" Then
                                        ' Same "True"/"False" rule as the credit note's booleans.
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(pCreditMemoLineRet.IsTaxable))
                                        sSQLFields = sSQLFields & ",IsTaxable"
                                        sSQLValues = sSQLValues & ",@IsTaxable"
                                    End If
                                    If Not pCreditMemoLineRet.Other1 = "" Then
                                        ' Other1 and Other2 are free text, each omitted when
                                        ' blank.
                                        .Parameters.AddWithValue("@Other1", pCreditMemoLineRet.Other1)
                                        sSQLFields = sSQLFields & ",Other1"
                                        sSQLValues = sSQLValues & ",@Other1"
                                    End If
                                    If Not pCreditMemoLineRet.Other2 = "" Then
                                        .Parameters.AddWithValue("@Other2", pCreditMemoLineRet.Other2)
                                        sSQLFields = sSQLFields & ",Other2"
                                        sSQLValues = sSQLValues & ",@Other2"
                                    End If
                                    ' Card fields are copied column by column as received, each
                                    ' only when non-blank.
                                    If Not pCreditMemoLineRet.CCTII_CreditCardNumber = "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", pCreditMemoLineRet.CCTII_CreditCardNumber)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardNumber"
                                        sSQLValues = sSQLValues & ",@CCTII_CreditCardNumber"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_ExpirationMonth = "" Then
                                        ' Parsed as a whole number: "07" gives 7, while text such
                                        ' as "July" throws FormatException and ends this parent's
                                        ' line list.
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(pCreditMemoLineRet.CCTII_ExpirationMonth))
                                        sSQLFields = sSQLFields & ",CCTII_ExpirationMonth"
                                        sSQLValues = sSQLValues & ",@CCTII_ExpirationMonth"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_ExpirationYear = "" Then
                                        ' Parsed as a whole number and stored as parsed, with no
                                        ' range check: "7" is stored as 7.
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(pCreditMemoLineRet.CCTII_ExpirationYear))
                                        sSQLFields = sSQLFields & ",CCTII_ExpirationYear"
                                        sSQLValues = sSQLValues & ",@CCTII_ExpirationYear"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_NameOnCard = "" Then
                                        ' The name on the card is stored as text as received.
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", pCreditMemoLineRet.CCTII_NameOnCard)
                                        sSQLFields = sSQLFields & ",CCTII_NameOnCard"
                                        sSQLValues = sSQLValues & ",@CCTII_NameOnCard"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_CreditCardAddress = "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", pCreditMemoLineRet.CCTII_CreditCardAddress)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardAddress"
                                        sSQLValues = sSQLValues & ",@CCTII_CreditCardAddress"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_CreditCardPostalCode = "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", pCreditMemoLineRet.CCTII_CreditCardPostalCode)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardPostalCode"
                                        sSQLValues = sSQLValues & ",@CCTII_CreditCardPostalCode"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_CommercialCardCode = "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", pCreditMemoLineRet.CCTII_CommercialCardCode)
                                        sSQLFields = sSQLFields & ",CCTII_CommercialCardCode"
                                        sSQLValues = sSQLValues & ",@CCTII_CommercialCardCode"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_TransactionMode = "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", pCreditMemoLineRet.CCTII_TransactionMode)
                                        sSQLFields = sSQLFields & ",CCTII_TransactionMode"
                                        sSQLValues = sSQLValues & ",@CCTII_TransactionMode"
                                    End If
                                    If Not pCreditMemoLineRet.CCTII_CreditCardTxnType = "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", pCreditMemoLineRet.CCTII_CreditCardTxnType)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardTxnType"
                                        sSQLValues = sSQLValues & ",@CCTII_CreditCardTxnType"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_ResultCode = "" Then
                                        ' Integer.Parse rules apply; a non-numeric result code
                                        ' throws and ends this parent's line list.
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(pCreditMemoLineRet.CCTRI_ResultCode))
                                        sSQLFields = sSQLFields & ",CCTRI_ResultCode"
                                        sSQLValues = sSQLValues & ",@CCTRI_ResultCode"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_ResultMessage = "" Then
                                        ' The result message is stored as text, unparsed.
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", pCreditMemoLineRet.CCTRI_ResultMessage)
                                        sSQLFields = sSQLFields & ",CCTRI_ResultMessage"
                                        sSQLValues = sSQLValues & ",@CCTRI_ResultMessage"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_CreditCardTransID = "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", pCreditMemoLineRet.CCTRI_CreditCardTransID)
                                        sSQLFields = sSQLFields & ",CCTRI_CreditCardTransID"
                                        sSQLValues = sSQLValues & ",@CCTRI_CreditCardTransID"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_MerchantAccountNumber = "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", pCreditMemoLineRet.CCTRI_MerchantAccountNumber)
                                        sSQLFields = sSQLFields & ",CCTRI_MerchantAccountNumber"
                                        sSQLValues = sSQLValues & ",@CCTRI_MerchantAccountNumber"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_AuthorizationCode = "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", pCreditMemoLineRet.CCTRI_AuthorizationCode)
                                        sSQLFields = sSQLFields & ",CCTRI_AuthorizationCode"
                                        sSQLValues = sSQLValues & ",@CCTRI_AuthorizationCode"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_AVSStreet = "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", pCreditMemoLineRet.CCTRI_AVSStreet)
                                        sSQLFields = sSQLFields & ",CCTRI_AVSStreet"
                                        sSQLValues = sSQLValues & ",@CCTRI_AVSStreet"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_AVSZip = "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", pCreditMemoLineRet.CCTRI_AVSZip)
                                        sSQLFields = sSQLFields & ",CCTRI_AVSZip"
                                        sSQLValues = sSQLValues & ",@CCTRI_AVSZip"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_CardSecurityCodeMatch = "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", pCreditMemoLineRet.CCTRI_CardSecurityCodeMatch)
                                        sSQLFields = sSQLFields & ",CCTRI_CardSecurityCodeMatch"
                                        sSQLValues = sSQLValues & ",@CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_ReconBatchID = "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", pCreditMemoLineRet.CCTRI_ReconBatchID)
                                        sSQLFields = sSQLFields & ",CCTRI_ReconBatchID"
                                        sSQLValues = sSQLValues & ",@CCTRI_ReconBatchID"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_PaymentGroupingCode = "" Then
                                        ' Parsed with Integer.Parse, so a grouping code with
                                        ' letters or a decimal point throws and ends this parent's
                                        ' line list.
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(pCreditMemoLineRet.CCTRI_PaymentGroupingCode))
                                        sSQLFields = sSQLFields & ",CCTRI_PaymentGroupingCode"
                                        sSQLValues = sSQLValues & ",@CCTRI_PaymentGroupingCode"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_PaymentStatus = "" Then
                                        ' Payment status is stored as text as received.
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", pCreditMemoLineRet.CCTRI_PaymentStatus)
                                        sSQLFields = sSQLFields & ",CCTRI_PaymentStatus"
                                        sSQLValues = sSQLValues & ",@CCTRI_PaymentStatus"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_TxnAuthorizationTime = "" Then
                                        ' Parsed with the current culture and bound as SQL
                                        ' datetime.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(pCreditMemoLineRet.CCTRI_TxnAuthorizationTime))
                                        sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationTime"
                                        sSQLValues = sSQLValues & ",@CCTRI_TxnAuthorizationTime"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_TxnAuthorizationStamp = "" Then
                                        ' Parsed to a 32-bit integer; a stamp above 2147483647
                                        ' throws OverflowException.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(pCreditMemoLineRet.CCTRI_TxnAuthorizationStamp))
                                        sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationStamp"
                                        sSQLValues = sSQLValues & ",@CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If Not pCreditMemoLineRet.CCTRI_ClientTransID = "" Then
                                        ' The client transaction ID is stored as text and omitted
                                        ' when blank.
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", pCreditMemoLineRet.CCTRI_ClientTransID)
                                        sSQLFields = sSQLFields & ",CCTRI_ClientTransID"
                                        sSQLValues = sSQLValues & ",@CCTRI_ClientTransID"
                                    End If
                                    ' Custom fields are always listed, NULL when blank, as for the
                                    ' credit note.
                                    If Not pCreditMemoLineRet.CustomField1 = "" Then
                                        ' The line's fifteen custom fields are always listed, each
                                        ' bound to its text or to DBNull.
                                        .Parameters.AddWithValue("@CustomField1", pCreditMemoLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField1"
                                    sSQLValues = sSQLValues & ",@CustomField1"
                                    If Not pCreditMemoLineRet.CustomField2 = "" Then
                                        .Parameters.AddWithValue("@CustomField2", pCreditMemoLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField2"
                                    sSQLValues = sSQLValues & ",@CustomField2"
                                    If Not pCreditMemoLineRet.CustomField3 = "" Then
                                        .Parameters.AddWithValue("@CustomField3", pCreditMemoLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField3"
                                    sSQLValues = sSQLValues & ",@CustomField3"
                                    If Not pCreditMemoLineRet.CustomField4 = "" Then
                                        .Parameters.AddWithValue("@CustomField4", pCreditMemoLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField4"
                                    sSQLValues = sSQLValues & ",@CustomField4"
                                    If Not pCreditMemoLineRet.CustomField5 = "" Then
                                        .Parameters.AddWithValue("@CustomField5", pCreditMemoLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField5"
                                    sSQLValues = sSQLValues & ",@CustomField5"
                                    If Not pCreditMemoLineRet.CustomField6 = "" Then
                                        .Parameters.AddWithValue("@CustomField6", pCreditMemoLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField6"
                                    sSQLValues = sSQLValues & ",@CustomField6"
                                    If Not pCreditMemoLineRet.CustomField7 = "" Then
                                        .Parameters.AddWithValue("@CustomField7", pCreditMemoLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField7"
                                    sSQLValues = sSQLValues & ",@CustomField7"
                                    If Not pCreditMemoLineRet.CustomField8 = "" Then
                                        .Parameters.AddWithValue("@CustomField8", pCreditMemoLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField8"
                                    sSQLValues = sSQLValues & ",@CustomField8"
                                    If Not pCreditMemoLineRet.CustomField9 = "" Then
                                        .Parameters.AddWithValue("@CustomField9", pCreditMemoLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField9"
                                    sSQLValues = sSQLValues & ",@CustomField9"
                                    If Not pCreditMemoLineRet.CustomField10 = "" Then
                                        .Parameters.AddWithValue("@CustomField10", pCreditMemoLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField10"
                                    sSQLValues = sSQLValues & ",@CustomField10"
                                    If Not pCreditMemoLineRet.CustomField11 = "" Then
                                        .Parameters.AddWithValue("@CustomField11", pCreditMemoLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField11"
                                    sSQLValues = sSQLValues & ",@CustomField11"
                                    If Not pCreditMemoLineRet.CustomField12 = "" Then
                                        .Parameters.AddWithValue("@CustomField12", pCreditMemoLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField12"
                                    sSQLValues = sSQLValues & ",@CustomField12"
                                    If Not pCreditMemoLineRet.CustomField13 = "" Then
                                        .Parameters.AddWithValue("@CustomField13", pCreditMemoLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField13"
                                    sSQLValues = sSQLValues & ",@CustomField13"
                                    If Not pCreditMemoLineRet.CustomField14 = "" Then
                                        .Parameters.AddWithValue("@CustomField14", pCreditMemoLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField14"
                                    sSQLValues = sSQLValues & ",@CustomField14"
                                    If Not pCreditMemoLineRet.CustomField15 = "" Then
                                        .Parameters.AddWithValue("@CustomField15", pCreditMemoLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField15"
                                    ' After this the list always holds fifteen custom-field
                                    ' columns, so even a line with every other field blank inserts
                                    ' a row.
                                    sSQLValues = sSQLValues & ",@CustomField15"
                                    'PARENT_IDKEY
                                    If Not pCreditMemoLineRet.PARENT_IDKEY = "" Then
                                        ' The parent key comes from the line object itself. It is
                                        ' omitted when blank.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", pCreditMemoLineRet.PARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    'Fields with unique indexes or unique identifiers cannot be null and this includes ID fields
                                    'So NULL is OK for GroupPARENT_IDKEY
                                    'GroupPARENT_IDKEY
                                    If Not pCreditMemoLineRet.GroupPARENT_IDKEY = "" Then
                                        ' For a line directly under the note this column is
                                        ' omitted when blank, leaving it to the table's default or
                                        ' NULL.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", pCreditMemoLineRet.GroupPARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    'Seq Num
                                    If Not pCreditMemoLineRet.SeqNum = -1 Then
                                        ' A SeqNum of -1 leaves the column out. Any other value, 0
                                        ' included, is written as text.
                                        .Parameters.AddWithValue("@SeqNum", pCreditMemoLineRet.SeqNum.ToString)
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sSQLValues = sSQLValues & ",@SeqNum"
                                    End If
                                    ' The field list and the value list are built in lockstep:
                                    ' every block above appends to both or to neither. INSERT
                                    ' pairs columns with values by position, so a block that
                                    ' touched only one list would shift every later value into the
                                    ' wrong column.
                                    sSQLIns = sSQLIns & sSQLFields & " ) VALUES ( " & sSQLValues & " )"

                                    .Connection = oConnSQL

                                    .CommandType = Data.CommandType.Text

                                    ' The finished INSERT for this ungrouped line.
                                    .CommandText = sSQLIns

                                End With

                                'Use base class' ExecuteNonQuery method
                                commandSQL.ExecuteNonQuery()

                                'kill the command
                                commandSQL.Dispose()
                            Next

                            ' Raised only after every ungrouped line of this parent has been
                            ' inserted.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' Logs the parent's TxnID with the statement of the line that failed.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & pCreditMemoList.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                            ' One error entry for each parent whose line list stopped early.
                            NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                        End Try
                    End If
                Next
                ' Zeroed at the end of the pass. The variable is read only inside this pass.
                nTotalCreditMemoLineRetReceived = 0 'reset
            Finally
            End Try

            'Add CreditMemoLineGroupRet records
            Try
                ' Third pass: each group row, followed by the lines inside it.
                For Each pCreditMemoList As CreditMemo In _creditMemoList
                    ' A parent with no groups is skipped, including the delete below.
                    If pCreditMemoList.creditMemoLineGroupRetList.Count > 0 Then
                        ' One Try covers a parent's group rows and the lines inside them. A
                        ' failure anywhere stops the rest of this parent's groups, and the rows
                        ' already inserted stay.
                        Try
                            ' Checked once per parent, before the delete of its group rows.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                ' Leaves the method. This is the last pass, so nothing after it is
                                ' skipped.
                                Exit Sub
                            End If

                            'Delete any existing child records associated with this parent idkey so that we do not get a key violation when we try to add a record that already exists
                            DeleteChildRecordFromDB("creditmemolinegroupret", pCreditMemoList.TxnID)

                            ' Raised once for each parent that has groups.
                            RaiseEvent ChildTableEvent("CreditMemoLineGroupRet")

                            RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")

                            ' Starts at 0 for each parent and counts groups, not lines.
                            Dim nChildCounter As Long = 0

                            ' Groups are handled in list order. For each group, its own row is
                            ' inserted first, then its lines.
                            For Each pCreditMemoLineGroupRet As CreditMemoLineGroupRet In pCreditMemoList.creditMemoLineGroupRetList

                                ' Example: a parent with 2 groups of 3 lines each raises 1 of N
                                ' and 2 of N, and its six lines raise nothing.
                                nChildCounter = nChildCounter + 1
                                ' Counts groups only; lines inside a group raise no
                                ' ChildRecordEvent.
                                RaiseEvent ChildRecordEvent(nChildCounter, nTotalCreditMemoLineGroupRetReceived)

                                sSQLFields = ""
                                sSQLValues = ""
                                ' Each group's statement starts fresh, and this text is what the
                                ' catch logs if the group row fails.
                                sSQLIns = "INSERT INTO creditmemolinegroupret ( "

                                ' A new command for the group row, separate from the commands used
                                ' for its lines.
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    'IDKEY
                                    If Not pCreditMemoLineGroupRet.TxnLineID = "" Then
                                        ' The group's TxnLineID is also the value passed to
                                        ' DeleteChildGroupRecordFromDB below.
                                        .Parameters.AddWithValue("@TxnLineID", pCreditMemoLineGroupRet.TxnLineID)
                                        ' The group's own TxnLineID goes first, without a leading
                                        ' comma.
                                        sSQLFields = sSQLFields & "TxnLineID"
                                        sSQLValues = sSQLValues & "@TxnLineID"
                                    End If
                                    If Not pCreditMemoLineGroupRet.ItemGroupRef_ListID = "" Then
                                        ' The item-group reference halves are listed
                                        ' independently.
                                        .Parameters.AddWithValue("@ItemGroupRef_ListID", pCreditMemoLineGroupRet.ItemGroupRef_ListID)
                                        sSQLFields = sSQLFields & ",ItemGroupRef_ListID"
                                        sSQLValues = sSQLValues & ",@ItemGroupRef_ListID"
                                    End If
                                    If Not pCreditMemoLineGroupRet.ItemGroupRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ItemGroupRef_FullName", pCreditMemoLineGroupRet.ItemGroupRef_FullName)
                                        sSQLFields = sSQLFields & ",ItemGroupRef_FullName"
                                        sSQLValues = sSQLValues & ",@ItemGroupRef_FullName"
                                    End If
                                    If Not pCreditMemoLineGroupRet.Desc = "" Then
                                        ' Uses the same [Desc] and @FooDesc pairing as the line
                                        ' inserts.
                                        .Parameters.AddWithValue("@FooDesc", pCreditMemoLineGroupRet.Desc)
                                        sSQLFields = sSQLFields & ",[Desc]"
                                        sSQLValues = sSQLValues & ",@FooDesc"
                                    End If
                                    If Not pCreditMemoLineGroupRet.Quantity = "" Then
                                        ' Quantity is parsed as Decimal and omitted when blank.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(pCreditMemoLineGroupRet.Quantity))
                                        sSQLFields = sSQLFields & ",Quantity"
                                        sSQLValues = sSQLValues & ",@Quantity"
                                    End If
                                    If Not pCreditMemoLineGroupRet.IsPrintItemsInGroup = "" Then
                                        ' Same "True"/"False" rule as the other booleans.
                                        .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(pCreditMemoLineGroupRet.IsPrintItemsInGroup))
                                        sSQLFields = sSQLFields & ",IsPrintItemsInGroup"
                                        sSQLValues = sSQLValues & ",@IsPrintItemsInGroup"
                                    End If
                                    If Not pCreditMemoLineGroupRet.TotalAmount = "" Then
                                        ' Stored as received; not computed from the group's lines.
                                        .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pCreditMemoLineGroupRet.TotalAmount))
                                        sSQLFields = sSQLFields & ",TotalAmount"
                                        sSQLValues = sSQLValues & ",@TotalAmount"
                                    End If
                                    If Not pCreditMemoLineGroupRet.ServiceDate = "" Then
                                        ' ServiceDate is parsed with the current culture and
                                        ' omitted when blank.
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(pCreditMemoLineGroupRet.ServiceDate))
                                        sSQLFields = sSQLFields & ",ServiceDate"
                                        sSQLValues = sSQLValues & ",@ServiceDate"
                                    End If
                                    If Not pCreditMemoLineGroupRet.OverrideUOMSetRef_ListID = "" Then
                                        ' The group's override reference, one column at a time.
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", pCreditMemoLineGroupRet.OverrideUOMSetRef_ListID)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                        sSQLValues = sSQLValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If Not pCreditMemoLineGroupRet.OverrideUOMSetRef_FullName = "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", pCreditMemoLineGroupRet.OverrideUOMSetRef_FullName)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                        sSQLValues = sSQLValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If Not pCreditMemoLineGroupRet.UnitOfMeasure = "" Then
                                        ' UnitOfMeasure is stored as text when present.
                                        .Parameters.AddWithValue("@UnitOfMeasure", pCreditMemoLineGroupRet.UnitOfMeasure)
                                        sSQLFields = sSQLFields & ",UnitOfMeasure"
                                        sSQLValues = sSQLValues & ",@UnitOfMeasure"
                                    End If
                                    ' The group row's fifteen custom fields are always listed,
                                    ' each bound to its text or to DBNull.
                                    If Not pCreditMemoLineGroupRet.CustomField1 = "" Then
                                        .Parameters.AddWithValue("@CustomField1", pCreditMemoLineGroupRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField1"
                                    sSQLValues = sSQLValues & ",@CustomField1"
                                    If Not pCreditMemoLineGroupRet.CustomField2 = "" Then
                                        .Parameters.AddWithValue("@CustomField2", pCreditMemoLineGroupRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField2"
                                    sSQLValues = sSQLValues & ",@CustomField2"
                                    If Not pCreditMemoLineGroupRet.CustomField3 = "" Then
                                        .Parameters.AddWithValue("@CustomField3", pCreditMemoLineGroupRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField3"
                                    sSQLValues = sSQLValues & ",@CustomField3"
                                    If Not pCreditMemoLineGroupRet.CustomField4 = "" Then
                                        .Parameters.AddWithValue("@CustomField4", pCreditMemoLineGroupRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField4"
                                    sSQLValues = sSQLValues & ",@CustomField4"
                                    If Not pCreditMemoLineGroupRet.CustomField5 = "" Then
                                        .Parameters.AddWithValue("@CustomField5", pCreditMemoLineGroupRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField5"
                                    sSQLValues = sSQLValues & ",@CustomField5"
                                    If Not pCreditMemoLineGroupRet.CustomField6 = "" Then
                                        .Parameters.AddWithValue("@CustomField6", pCreditMemoLineGroupRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField6"
                                    sSQLValues = sSQLValues & ",@CustomField6"
                                    If Not pCreditMemoLineGroupRet.CustomField7 = "" Then
                                        .Parameters.AddWithValue("@CustomField7", pCreditMemoLineGroupRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField7"
                                    sSQLValues = sSQLValues & ",@CustomField7"
                                    If Not pCreditMemoLineGroupRet.CustomField8 = "" Then
                                        .Parameters.AddWithValue("@CustomField8", pCreditMemoLineGroupRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField8"
                                    sSQLValues = sSQLValues & ",@CustomField8"
                                    If Not pCreditMemoLineGroupRet.CustomField9 = "" Then
                                        .Parameters.AddWithValue("@CustomField9", pCreditMemoLineGroupRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField9"
                                    sSQLValues = sSQLValues & ",@CustomField9"
                                    If Not pCreditMemoLineGroupRet.CustomField10 = "" Then
                                        .Parameters.AddWithValue("@CustomField10", pCreditMemoLineGroupRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField10"
                                    sSQLValues = sSQLValues & ",@CustomField10"
                                    If Not pCreditMemoLineGroupRet.CustomField11 = "" Then
                                        .Parameters.AddWithValue("@CustomField11", pCreditMemoLineGroupRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField11"
                                    sSQLValues = sSQLValues & ",@CustomField11"
                                    If Not pCreditMemoLineGroupRet.CustomField12 = "" Then
                                        .Parameters.AddWithValue("@CustomField12", pCreditMemoLineGroupRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField12"
                                    sSQLValues = sSQLValues & ",@CustomField12"
                                    If Not pCreditMemoLineGroupRet.CustomField13 = "" Then
                                        .Parameters.AddWithValue("@CustomField13", pCreditMemoLineGroupRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField13"
                                    sSQLValues = sSQLValues & ",@CustomField13"
                                    If Not pCreditMemoLineGroupRet.CustomField14 = "" Then
                                        .Parameters.AddWithValue("@CustomField14", pCreditMemoLineGroupRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField14"
                                    sSQLValues = sSQLValues & ",@CustomField14"
                                    If Not pCreditMemoLineGroupRet.CustomField15 = "" Then
                                        .Parameters.AddWithValue("@CustomField15", pCreditMemoLineGroupRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField15"
                                    ' Every group row names all fifteen custom-field columns,
                                    ' whatever else is blank.
                                    sSQLValues = sSQLValues & ",@CustomField15"
                                    'PARENT_IDKEY
                                    If Not pCreditMemoLineGroupRet.PARENT_IDKEY = "" Then
                                        ' The parent key comes from the group object and is
                                        ' omitted when blank.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", pCreditMemoLineGroupRet.PARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    'GroupPARENT_IDKEY
                                    If Not pCreditMemoLineGroupRet.GroupPARENT_IDKEY = "" Then
                                        ' Written on the group row only when the group object
                                        ' carries a value.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", pCreditMemoLineGroupRet.GroupPARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    'Seq Num
                                    If Not pCreditMemoLineGroupRet.SeqNum = -1 Then
                                        ' A SeqNum of -1 leaves the column out. Any other value is
                                        ' written as text.
                                        .Parameters.AddWithValue("@SeqNum", pCreditMemoLineGroupRet.SeqNum.ToString)
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sSQLValues = sSQLValues & ",@SeqNum"
                                    End If
                                    ' The group row is inserted before its lines are cleared and
                                    ' re-inserted.
                                    sSQLIns = sSQLIns & sSQLFields & " ) VALUES ( " & sSQLValues & " )"

                                    .Connection = oConnSQL

                                    .CommandType = Data.CommandType.Text

                                    ' The finished INSERT for the group row, which runs before any
                                    ' of its lines are written.
                                    .CommandText = sSQLIns

                                End With

                                'Use base class' ExecuteNonQuery method
                                commandSQL.ExecuteNonQuery()

                                'kill the command
                                commandSQL.Dispose()

                                'Delete any existing child records associated with this parent group so that we do not get a key violation when we try to add a record that already exists
                                'This feels a bit hacky but it works because a Group cannot be the child of another group
                                DeleteChildGroupRecordFromDB("creditmemolineret", pCreditMemoLineGroupRet.TxnLineID)

                                'If any child CreditMemoLineRet under CreditMemoLineGroupRet add them
                                For Each pCreditMemoLineRet As CreditMemoLineRet In pCreditMemoLineGroupRet.creditMemoLineRetList
                                    ' Grouped lines reuse the same builder variables. Clearing
                                    ' them here keeps the group row's columns out of each line's
                                    ' statement.
                                    sSQLFields = ""
                                    sSQLValues = ""
                                    ' Same table as the second pass; grouped and ungrouped lines
                                    ' share creditmemolineret.
                                    sSQLIns = "INSERT INTO creditmemolineret ( "

                                    ' A new command for each grouped line.
                                    commandSQL = New SqlCommand
                                    With commandSQL
                                        .Parameters.Clear()
                                        'IDKEY
                                        If Not pCreditMemoLineRet.TxnLineID = "" Then
                                            ' The grouped line's own TxnLineID, placed first in
                                            ' its column list.
                                            .Parameters.AddWithValue("@TxnLineID", pCreditMemoLineRet.TxnLineID)
                                            sSQLFields = sSQLFields & "TxnLineID"
                                            sSQLValues = sSQLValues & "@TxnLineID"
                                        End If
                                        If Not pCreditMemoLineRet.ItemRef_ListID = "" Then
                                            .Parameters.AddWithValue("@ItemRef_ListID", pCreditMemoLineRet.ItemRef_ListID)
                                            sSQLFields = sSQLFields & ",ItemRef_ListID"
                                            sSQLValues = sSQLValues & ",@ItemRef_ListID"
                                        End If
                                        If Not pCreditMemoLineRet.ItemRef_FullName = "" Then
                                            .Parameters.AddWithValue("@ItemRef_FullName", pCreditMemoLineRet.ItemRef_FullName)
                                            sSQLFields = sSQLFields & ",ItemRef_FullName"
                                            sSQLValues = sSQLValues & ",@ItemRef_FullName"
                                        End If
                                        If Not pCreditMemoLineRet.Desc = "" Then
                                            .Parameters.AddWithValue("@FooDesc", pCreditMemoLineRet.Desc)
                                            sSQLFields = sSQLFields & ",[Desc]"
                                            sSQLValues = sSQLValues & ",@FooDesc"
                                        End If
                                        If Not pCreditMemoLineRet.Quantity = "" Then
                                            ' Same Decimal parse as for ungrouped lines.
                                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(pCreditMemoLineRet.Quantity))
                                            sSQLFields = sSQLFields & ",Quantity"
                                            sSQLValues = sSQLValues & ",@Quantity"
                                        End If
                                        If Not pCreditMemoLineRet.UnitOfMeasure = "" Then
                                            .Parameters.AddWithValue("@UnitOfMeasure", pCreditMemoLineRet.UnitOfMeasure)
                                            sSQLFields = sSQLFields & ",UnitOfMeasure"
                                            sSQLValues = sSQLValues & ",@UnitOfMeasure"
                                        End If
                                        If Not pCreditMemoLineRet.OverrideUOMSetRef_ListID = "" Then
                                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", pCreditMemoLineRet.OverrideUOMSetRef_ListID)
                                            sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                            sSQLValues = sSQLValues & ",@OverrideUOMSetRef_ListID"
                                        End If
                                        If Not pCreditMemoLineRet.OverrideUOMSetRef_FullName = "" Then
                                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", pCreditMemoLineRet.OverrideUOMSetRef_FullName)
                                            sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                            sSQLValues = sSQLValues & ",@OverrideUOMSetRef_FullName"
                                        End If
                                        If Not pCreditMemoLineRet.Rate = "" Then
                                            ' Rate is stored as Decimal when present.
                                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(pCreditMemoLineRet.Rate))
                                            sSQLFields = sSQLFields & ",Rate"
                                            sSQLValues = sSQLValues & ",@Rate"
                                        End If
                                        If Not pCreditMemoLineRet.RatePercent = "" Then
                                            .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(pCreditMemoLineRet.RatePercent))
                                            sSQLFields = sSQLFields & ",RatePercent"
                                            sSQLValues = sSQLValues & ",@RatePercent"
                                        End If
                                        If Not pCreditMemoLineRet.ClassRef_ListID = "" Then
                                            .Parameters.AddWithValue("@ClassRef_ListID", pCreditMemoLineRet.ClassRef_ListID)
                                            sSQLFields = sSQLFields & ",ClassRef_ListID"
                                            sSQLValues = sSQLValues & ",@ClassRef_ListID"
                                        End If
                                        If Not pCreditMemoLineRet.ClassRef_FullName = "" Then
                                            .Parameters.AddWithValue("@ClassRef_FullName", pCreditMemoLineRet.ClassRef_FullName)
                                            sSQLFields = sSQLFields & ",ClassRef_FullName"
                                            sSQLValues = sSQLValues & ",@ClassRef_FullName"
                                        End If
                                        If Not pCreditMemoLineRet.Amount = "" Then
                                            ' Stored as received and not summed into the group's
                                            ' TotalAmount.
                                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(pCreditMemoLineRet.Amount))
                                            sSQLFields = sSQLFields & ",Amount"
                                            sSQLValues = sSQLValues & ",@Amount"
                                        End If
                                        If Not pCreditMemoLineRet.TaxAmount = "" Then
                                            .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(pCreditMemoLineRet.TaxAmount))
                                            sSQLFields = sSQLFields & ",TaxAmount"
                                            sSQLValues = sSQLValues & ",@TaxAmount"
                                        End If
                                        If Not pCreditMemoLineRet.InvSiteRef_ListID = "" Then
                                            .Parameters.AddWithValue("@InvSiteRef_ListID", pCreditMemoLineRet.InvSiteRef_ListID)
                                            sSQLFields = sSQLFields & ",InvSiteRef_ListID"
                                            sSQLValues = sSQLValues & ",@InvSiteRef_ListID"
                                        End If
                                        If Not pCreditMemoLineRet.InvSiteRef_FullName = "" Then
                                            .Parameters.AddWithValue("@InvSiteRef_FullName", pCreditMemoLineRet.InvSiteRef_FullName)
                                            sSQLFields = sSQLFields & ",InvSiteRef_FullName"
                                            sSQLValues = sSQLValues & ",@InvSiteRef_FullName"
                                        End If
                                        If Not pCreditMemoLineRet.InvSiteLocRef_ListID = "" Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", pCreditMemoLineRet.InvSiteLocRef_ListID)
                                            sSQLFields = sSQLFields & ",InvSiteLocRef_ListID"
                                            sSQLValues = sSQLValues & ",@InvSiteLocRef_ListID"
                                        End If
                                        If Not pCreditMemoLineRet.InvSiteLocRef_FullName = "" Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", pCreditMemoLineRet.InvSiteLocRef_FullName)
                                            sSQLFields = sSQLFields & ",InvSiteLocRef_FullName"
                                            sSQLValues = sSQLValues & ",@InvSiteLocRef_FullName"
                                        End If
                                        If Not pCreditMemoLineRet.SerialNumber = "" Then
                                            .Parameters.AddWithValue("@SerialNumber", pCreditMemoLineRet.SerialNumber)
                                            sSQLFields = sSQLFields & ",SerialNumber"
                                            sSQLValues = sSQLValues & ",@SerialNumber"
                                        End If
                                        If Not pCreditMemoLineRet.LotNumber = "" Then
                                            .Parameters.AddWithValue("@LotNumber", pCreditMemoLineRet.LotNumber)
                                            sSQLFields = sSQLFields & ",LotNumber"
                                            sSQLValues = sSQLValues & ",@LotNumber"
                                        End If
                                        If Not pCreditMemoLineRet.ServiceDate = "" Then
                                            .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(pCreditMemoLineRet.ServiceDate))
                                            sSQLFields = sSQLFields & ",ServiceDate"
                                            sSQLValues = sSQLValues & ",@ServiceDate"
                                        End If
                                        If Not pCreditMemoLineRet.SalesTaxCodeRef_ListID = "" Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", pCreditMemoLineRet.SalesTaxCodeRef_ListID)
                                            sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                                            sSQLValues = sSQLValues & ",@SalesTaxCodeRef_ListID"
                                        End If
                                        If Not pCreditMemoLineRet.SalesTaxCodeRef_FullName = "" Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", pCreditMemoLineRet.SalesTaxCodeRef_FullName)
                                            sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                                            sSQLValues = sSQLValues & ",@SalesTaxCodeRef_FullName"
                                        End If
                                        If Not pCreditMemoLineRet.IsTaxable = "" Then
                                            ' Same "True"/"False" parse. A bad flag stops this
                                            ' parent's remaining groups and lines.
                                            .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(pCreditMemoLineRet.IsTaxable))
                                            sSQLFields = sSQLFields & ",IsTaxable"
                                            sSQLValues = sSQLValues & ",@IsTaxable"
                                        End If
                                        If Not pCreditMemoLineRet.Other1 = "" Then
                                            .Parameters.AddWithValue("@Other1", pCreditMemoLineRet.Other1)
                                            sSQLFields = sSQLFields & ",Other1"
                                            sSQLValues = sSQLValues & ",@Other1"
                                        End If
                                        If Not pCreditMemoLineRet.Other2 = "" Then
                                            .Parameters.AddWithValue("@Other2", pCreditMemoLineRet.Other2)
                                            sSQLFields = sSQLFields & ",Other2"
                                            sSQLValues = sSQLValues & ",@Other2"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_CreditCardNumber = "" Then
                                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", pCreditMemoLineRet.CCTII_CreditCardNumber)
                                            sSQLFields = sSQLFields & ",CCTII_CreditCardNumber"
                                            sSQLValues = sSQLValues & ",@CCTII_CreditCardNumber"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_ExpirationMonth = "" Then
                                            ' Parsed as a whole number, so "07" gives 7.
                                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(pCreditMemoLineRet.CCTII_ExpirationMonth))
                                            sSQLFields = sSQLFields & ",CCTII_ExpirationMonth"
                                            sSQLValues = sSQLValues & ",@CCTII_ExpirationMonth"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_ExpirationYear = "" Then
                                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(pCreditMemoLineRet.CCTII_ExpirationYear))
                                            sSQLFields = sSQLFields & ",CCTII_ExpirationYear"
                                            sSQLValues = sSQLValues & ",@CCTII_ExpirationYear"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_NameOnCard = "" Then
                                            .Parameters.AddWithValue("@CCTII_NameOnCard", pCreditMemoLineRet.CCTII_NameOnCard)
                                            sSQLFields = sSQLFields & ",CCTII_NameOnCard"
                                            sSQLValues = sSQLValues & ",@CCTII_NameOnCard"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_CreditCardAddress = "" Then
                                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", pCreditMemoLineRet.CCTII_CreditCardAddress)
                                            sSQLFields = sSQLFields & ",CCTII_CreditCardAddress"
                                            sSQLValues = sSQLValues & ",@CCTII_CreditCardAddress"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_CreditCardPostalCode = "" Then
                                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", pCreditMemoLineRet.CCTII_CreditCardPostalCode)
                                            sSQLFields = sSQLFields & ",CCTII_CreditCardPostalCode"
                                            sSQLValues = sSQLValues & ",@CCTII_CreditCardPostalCode"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_CommercialCardCode = "" Then
                                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", pCreditMemoLineRet.CCTII_CommercialCardCode)
                                            sSQLFields = sSQLFields & ",CCTII_CommercialCardCode"
                                            sSQLValues = sSQLValues & ",@CCTII_CommercialCardCode"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_TransactionMode = "" Then
                                            .Parameters.AddWithValue("@CCTII_TransactionMode", pCreditMemoLineRet.CCTII_TransactionMode)
                                            sSQLFields = sSQLFields & ",CCTII_TransactionMode"
                                            sSQLValues = sSQLValues & ",@CCTII_TransactionMode"
                                        End If
                                        If Not pCreditMemoLineRet.CCTII_CreditCardTxnType = "" Then
                                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", pCreditMemoLineRet.CCTII_CreditCardTxnType)
                                            sSQLFields = sSQLFields & ",CCTII_CreditCardTxnType"
                                            sSQLValues = sSQLValues & ",@CCTII_CreditCardTxnType"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_ResultCode = "" Then
                                            ' Integer.Parse rules apply. A non-numeric code ends
                                            ' this parent's group pass.
                                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(pCreditMemoLineRet.CCTRI_ResultCode))
                                            sSQLFields = sSQLFields & ",CCTRI_ResultCode"
                                            sSQLValues = sSQLValues & ",@CCTRI_ResultCode"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_ResultMessage = "" Then
                                            .Parameters.AddWithValue("@CCTRI_ResultMessage", pCreditMemoLineRet.CCTRI_ResultMessage)
                                            sSQLFields = sSQLFields & ",CCTRI_ResultMessage"
                                            sSQLValues = sSQLValues & ",@CCTRI_ResultMessage"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_CreditCardTransID = "" Then
                                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", pCreditMemoLineRet.CCTRI_CreditCardTransID)
                                            sSQLFields = sSQLFields & ",CCTRI_CreditCardTransID"
                                            sSQLValues = sSQLValues & ",@CCTRI_CreditCardTransID"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_MerchantAccountNumber = "" Then
                                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", pCreditMemoLineRet.CCTRI_MerchantAccountNumber)
                                            sSQLFields = sSQLFields & ",CCTRI_MerchantAccountNumber"
                                            sSQLValues = sSQLValues & ",@CCTRI_MerchantAccountNumber"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_AuthorizationCode = "" Then
                                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", pCreditMemoLineRet.CCTRI_AuthorizationCode)
                                            sSQLFields = sSQLFields & ",CCTRI_AuthorizationCode"
                                            sSQLValues = sSQLValues & ",@CCTRI_AuthorizationCode"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_AVSStreet = "" Then
                                            .Parameters.AddWithValue("@CCTRI_AVSStreet", pCreditMemoLineRet.CCTRI_AVSStreet)
                                            sSQLFields = sSQLFields & ",CCTRI_AVSStreet"
                                            sSQLValues = sSQLValues & ",@CCTRI_AVSStreet"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_AVSZip = "" Then
                                            .Parameters.AddWithValue("@CCTRI_AVSZip", pCreditMemoLineRet.CCTRI_AVSZip)
                                            sSQLFields = sSQLFields & ",CCTRI_AVSZip"
                                            sSQLValues = sSQLValues & ",@CCTRI_AVSZip"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_CardSecurityCodeMatch = "" Then
                                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", pCreditMemoLineRet.CCTRI_CardSecurityCodeMatch)
                                            sSQLFields = sSQLFields & ",CCTRI_CardSecurityCodeMatch"
                                            sSQLValues = sSQLValues & ",@CCTRI_CardSecurityCodeMatch"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_ReconBatchID = "" Then
                                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", pCreditMemoLineRet.CCTRI_ReconBatchID)
                                            sSQLFields = sSQLFields & ",CCTRI_ReconBatchID"
                                            sSQLValues = sSQLValues & ",@CCTRI_ReconBatchID"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_PaymentGroupingCode = "" Then
                                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(pCreditMemoLineRet.CCTRI_PaymentGroupingCode))
                                            sSQLFields = sSQLFields & ",CCTRI_PaymentGroupingCode"
                                            sSQLValues = sSQLValues & ",@CCTRI_PaymentGroupingCode"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_PaymentStatus = "" Then
                                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", pCreditMemoLineRet.CCTRI_PaymentStatus)
                                            sSQLFields = sSQLFields & ",CCTRI_PaymentStatus"
                                            sSQLValues = sSQLValues & ",@CCTRI_PaymentStatus"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_TxnAuthorizationTime = "" Then
                                            ' Parsed with the current culture and bound as SQL
                                            ' datetime.
                                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(pCreditMemoLineRet.CCTRI_TxnAuthorizationTime))
                                            sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationTime"
                                            sSQLValues = sSQLValues & ",@CCTRI_TxnAuthorizationTime"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_TxnAuthorizationStamp = "" Then
                                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(pCreditMemoLineRet.CCTRI_TxnAuthorizationStamp))
                                            sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationStamp"
                                            sSQLValues = sSQLValues & ",@CCTRI_TxnAuthorizationStamp"
                                        End If
                                        If Not pCreditMemoLineRet.CCTRI_ClientTransID = "" Then
                                            .Parameters.AddWithValue("@CCTRI_ClientTransID", pCreditMemoLineRet.CCTRI_ClientTransID)
                                            sSQLFields = sSQLFields & ",CCTRI_ClientTransID"
                                            sSQLValues = sSQLValues & ",@CCTRI_ClientTransID"
                                        End If
                                        If Not pCreditMemoLineRet.CustomField1 = "" Then
                                            ' The grouped line's custom fields are always listed,
                                            ' each bound to its text or to DBNull.
                                            .Parameters.AddWithValue("@CustomField1", pCreditMemoLineRet.CustomField1)
                                        Else
                                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField1"
                                        sSQLValues = sSQLValues & ",@CustomField1"
                                        If Not pCreditMemoLineRet.CustomField2 = "" Then
                                            .Parameters.AddWithValue("@CustomField2", pCreditMemoLineRet.CustomField2)
                                        Else
                                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField2"
                                        sSQLValues = sSQLValues & ",@CustomField2"
                                        If Not pCreditMemoLineRet.CustomField3 = "" Then
                                            .Parameters.AddWithValue("@CustomField3", pCreditMemoLineRet.CustomField3)
                                        Else
                                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField3"
                                        sSQLValues = sSQLValues & ",@CustomField3"
                                        If Not pCreditMemoLineRet.CustomField4 = "" Then
                                            .Parameters.AddWithValue("@CustomField4", pCreditMemoLineRet.CustomField4)
                                        Else
                                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField4"
                                        sSQLValues = sSQLValues & ",@CustomField4"
                                        If Not pCreditMemoLineRet.CustomField5 = "" Then
                                            .Parameters.AddWithValue("@CustomField5", pCreditMemoLineRet.CustomField5)
                                        Else
                                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField5"
                                        sSQLValues = sSQLValues & ",@CustomField5"
                                        If Not pCreditMemoLineRet.CustomField6 = "" Then
                                            .Parameters.AddWithValue("@CustomField6", pCreditMemoLineRet.CustomField6)
                                        Else
                                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField6"
                                        sSQLValues = sSQLValues & ",@CustomField6"
                                        If Not pCreditMemoLineRet.CustomField7 = "" Then
                                            .Parameters.AddWithValue("@CustomField7", pCreditMemoLineRet.CustomField7)
                                        Else
                                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField7"
                                        sSQLValues = sSQLValues & ",@CustomField7"
                                        If Not pCreditMemoLineRet.CustomField8 = "" Then
                                            .Parameters.AddWithValue("@CustomField8", pCreditMemoLineRet.CustomField8)
                                        Else
                                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField8"
                                        sSQLValues = sSQLValues & ",@CustomField8"
                                        If Not pCreditMemoLineRet.CustomField9 = "" Then
                                            .Parameters.AddWithValue("@CustomField9", pCreditMemoLineRet.CustomField9)
                                        Else
                                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField9"
                                        sSQLValues = sSQLValues & ",@CustomField9"
                                        If Not pCreditMemoLineRet.CustomField10 = "" Then
                                            .Parameters.AddWithValue("@CustomField10", pCreditMemoLineRet.CustomField10)
                                        Else
                                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField10"
                                        sSQLValues = sSQLValues & ",@CustomField10"
                                        If Not pCreditMemoLineRet.CustomField11 = "" Then
                                            .Parameters.AddWithValue("@CustomField11", pCreditMemoLineRet.CustomField11)
                                        Else
                                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField11"
                                        sSQLValues = sSQLValues & ",@CustomField11"
                                        If Not pCreditMemoLineRet.CustomField12 = "" Then
                                            .Parameters.AddWithValue("@CustomField12", pCreditMemoLineRet.CustomField12)
                                        Else
                                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField12"
                                        sSQLValues = sSQLValues & ",@CustomField12"
                                        If Not pCreditMemoLineRet.CustomField13 = "" Then
                                            .Parameters.AddWithValue("@CustomField13", pCreditMemoLineRet.CustomField13)
                                        Else
                                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField13"
                                        sSQLValues = sSQLValues & ",@CustomField13"
                                        If Not pCreditMemoLineRet.CustomField14 = "" Then
                                            .Parameters.AddWithValue("@CustomField14", pCreditMemoLineRet.CustomField14)
                                        Else
                                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField14"
                                        sSQLValues = sSQLValues & ",@CustomField14"
                                        If Not pCreditMemoLineRet.CustomField15 = "" Then
                                            .Parameters.AddWithValue("@CustomField15", pCreditMemoLineRet.CustomField15)
                                        Else
                                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                        End If
                                        sSQLFields = sSQLFields & ",CustomField15"
                                        sSQLValues = sSQLValues & ",@CustomField15"
                                        'PARENT_IDKEY
                                        If Not pCreditMemoLineRet.PARENT_IDKEY = "" Then
                                            ' The parent key is taken from the line object. It is
                                            ' omitted when blank.
                                            .Parameters.AddWithValue("@PARENT_IDKEY", pCreditMemoLineRet.PARENT_IDKEY)
                                            sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                            sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                        End If
                                        'Fields with unique indexes or unique identifiers cannot be null and this includes ID fields
                                        'So NULL is OK for GroupPARENT_IDKEY
                                        'GroupPARENT_IDKEY
                                        If Not pCreditMemoLineRet.GroupPARENT_IDKEY = "" Then
                                            ' For a line inside a group, the group link is the
                                            ' line object's own GroupPARENT_IDKEY. It is not taken
                                            ' from pCreditMemoLineGroupRet.TxnLineID, and it is
                                            ' omitted when blank.
                                            .Parameters.AddWithValue("@GroupPARENT_IDKEY", pCreditMemoLineRet.GroupPARENT_IDKEY)
                                            sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                            sSQLValues = sSQLValues & ",@GroupPARENT_IDKEY"
                                        End If
                                        'Seq Num
                                        If Not pCreditMemoLineRet.SeqNum = -1 Then
                                            ' A SeqNum of -1 leaves the column out. Any other
                                            ' value is written as text.
                                            .Parameters.AddWithValue("@SeqNum", pCreditMemoLineRet.SeqNum.ToString)
                                            sSQLFields = sSQLFields & ",SeqNum"
                                            sSQLValues = sSQLValues & ",@SeqNum"
                                        End If
                                        ' Joined the same way as the ungrouped-line insert, into
                                        ' the same table.
                                        sSQLIns = sSQLIns & sSQLFields & " ) VALUES ( " & sSQLValues & " )"

                                        .Connection = oConnSQL

                                        .CommandType = Data.CommandType.Text

                                        ' The finished INSERT for this grouped line.
                                        .CommandText = sSQLIns

                                    End With

                                    'Use base class' ExecuteNonQuery method
                                    commandSQL.ExecuteNonQuery()

                                    'kill the command
                                    commandSQL.Dispose()
                                Next

                            Next

                            ' Raised only after every group of this parent, and every line inside
                            ' them, has been inserted.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' Logs the parent's TxnID and the statement of the group or grouped
                            ' line that failed.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & pCreditMemoList.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                            ' One error entry for each parent whose group pass stopped early.
                            NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                        End Try
                    End If
                Next
                ' Zeroed when the last pass ends. Nothing in the method reads the variable
                ' afterwards.
                nTotalCreditMemoLineGroupRetReceived = 0 'reset
            Finally
            End Try

        End If

    End Sub
#End Region

End Class
