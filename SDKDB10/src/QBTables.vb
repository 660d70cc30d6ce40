Imports System.IO
Imports Enumerations
Imports SDKDB10.Globals_SDKDB

''' <summary>
''' The catalogue belongs to one instance and is loaded on first use, by GetTableList or by any
''' lookup. Every instance that loads rewrites the same definitions file under appDataPath. Lookups
''' are linear scans that compare strings with VB's = operator.
''' </summary>
Public Class QBTables

   ''' <summary>
   ''' ReadOnly fixes only the reference. LoadQBTables still fills and appends to the list.
   ''' </summary>
   Private ReadOnly tableList As New List(Of QBTable)
   ''' <summary>
   ''' True only after a load that got past reading the whole file. The lookups do not read it;
   ''' they test the list count instead.
   ''' </summary>
   Private tablesLoaded As Boolean = False

   ''' <summary>
   ''' Loads on first use, keyed on tablesLoaded, not on the list count the lookups below use.
   ''' After a failed load tablesLoaded is still False, so the next call here runs LoadQBTables
   ''' again on top of whatever the failed run left in tableList. The caller gets tableList itself,
   ''' not a copy, so any change made through it shows up in every later lookup.
   ''' </summary>
   Public Function GetTableList() As List(Of QBTable)

       ' Each call after a successful load skips this and returns the list as it stands. A load
       ' started from one of the lookups also sets tablesLoaded when it finishes, so GetTableList
       ' does not load a second time after it.
       If Not tablesLoaded Then LoadQBTables()

       ' Assigning to the function name sets the return value. The list comes back even when the
       ' load above failed. In that case it may be empty, or hold only the rows read before the
       ' failure, without Preferences and Host. The caller cannot read tablesLoaded, so the count
       ' and contents are its only sign of what happened.
       GetTableList = tableList

   End Function

   ''' <summary>
   ''' Returns the first table whose TableNameDB equals the argument under VB's = operator. Returns
   ''' Nothing when no table matches and also when loading or searching throws, so the caller
   ''' cannot tell the two apart; only the error is logged. The list is loaded only while it is
   ''' empty, so once any table has been added this never retries a load. SetTableValues calls this
   ''' during the load. By then the list holds the parsed rows plus Preferences and Host, so the
   ''' count is at least 2 and LoadQBTables is not entered again.
   ''' </summary>
   Public Function GetTableByTableNameDB(ByVal _TableNameDB As String) As QBTable

       ' LoadQBTables catches exceptions raised inside its own Try and only logs them. A failed
       ' load therefore usually reaches the loop below as a short or empty list, not as an
       ' exception caught here.
       Try

           ' Only the count is tested. After a load that failed part way, the rows already read
           ' keep the count above 0. This lookup then searches that partial list and never loads
           ' again, and a table from a later line, or Preferences and Host, is simply not found.
           If tableList.Count = 0 Then LoadQBTables()

           For Each tableLoop As QBTable In tableList
               ' Example: GetTableByTableNameDB("bill") walks tableList from index 0 and stops at
               ' the first table whose TableNameDB is bill. Because the file rows sit ahead of
               ' Preferences and Host, a file row named Preferences would be returned before the
               ' hand-added one.
               If tableLoop.TableNameDB = _TableNameDB Then
                   ' Returning from inside the For Each ends the scan at the first match, so a
                   ' later table with the same TableNameDB is never reached.
                   Return tableLoop
               End If

           Next

           'No matching table name so return nothing
           Return Nothing

       Catch ex As Exception
           ' Nothing here looks the same to the caller as no match. The log entry is the only
           ' trace of the error.
           gLog.LogEntry(gError, "Error loading table list. GetTableByTableNameDB" & ex.Message, "SDKDB", False)
           ' An exception thrown by gLog.LogEntry itself is not caught here and passes on to the
           ' caller.
           Return Nothing
       End Try

   End Function

   ''' <summary>
   ''' Matches the display Name set in SetTableValues, not the name read from the file. A table
   ''' with no Case there never gets a Name, so it cannot be found here. The loading rule and the
   ''' Nothing result are the same as in GetTableByTableNameDB.
   ''' </summary>
   Public Function GetTableByName(ByVal _Name As String) As QBTable

       Try

           ' A load started here also runs SetTableValues, which is what gives the tables their
           ' Name. The first call on an empty catalogue can therefore still find a table by
           ' display Name once that load completes.
           If tableList.Count = 0 Then LoadQBTables()

           For Each tableLoop As QBTable In tableList
               ' Name values come from the Case blocks in SetTableValues, for example "Customer
               ' Message" for customermsg and "Custom Field Definitions" for dataextdef, so the
               ' TableNameQB or TableNameDB spelling does not match here. If SetTableValues
               ' stopped part way, the tables its first pass had not reached, other than
               ' Preferences and Host, have no Name and are not found.
               If tableLoop.Name = _Name Then
                   Return tableLoop
               End If

           Next

           'No matching table name so return nothing
           Return Nothing

       Catch ex As Exception
           gLog.LogEntry(gError, "Error loading table list. GetTableByName" & ex.Message, "SDKDB", False)
           Return Nothing
       End Try

   End Function

   ''' <summary>
   ''' SetTableValues gives several tables the same TableNameEnumValue. A value shared by several
   ''' tables returns whichever comes first in tableList. Nothing is returned both on no match and
   ''' on error.
   ''' </summary>
   Public Function GetTableByTableNameEnumValue(ByVal _TableNameEnumValue As String) As QBTable

       Try

           ' The lazy load here follows the same count rule. After any partial load, this lookup
           ' too searches only what is already in tableList.
           If tableList.Count = 0 Then LoadQBTables()

           For Each tableLoop As QBTable In tableList
               ' Every table in SetTableValues whose TableNameDB ends in ret, and ratehistory as
               ' well, is given qbTableName.qbGroup. A search for that value returns the first of
               ' those in tableList, which follows the line order of the definitions file.
               ' Preferences and Host carry their own values, set in both LoadQBTables and
               ' SetTableValues.
               If tableLoop.TableNameEnumValue = _TableNameEnumValue Then
                   Return tableLoop
               End If

           Next

           'No matching table name so return nothing
           Return Nothing

       Catch ex As Exception
           gLog.LogEntry(gError, "Error loading table list. GetTableByTableNameEnumValue" & ex.Message, "SDKDB", False)
           Return Nothing
       End Try

   End Function

   ''' <summary>
   ''' Writes the embedded table definitions to disk and reads them back, one table per line. It
   ''' then appends Preferences and Host and runs SetTableValues. tableList is never cleared here,
   ''' so each further call appends another full set of tables. Any exception ends the whole load:
   ''' the lines already read stay in tableList, Preferences and Host are not added, SetTableValues
   ''' does not run and tablesLoaded stays False.
   ''' </summary>
   Public Sub LoadQBTables()

       ' Declared outside the Try so that both log calls can report the TableNameDB of the last
       ' table started. If a line fails before its name is split out, the logged name is the
       ' previous line's. If the very first line fails, it is whatever a fresh QBTable holds.
       Dim tableCurrent As New QBTable

       ' The Try covers the folder, the file write, the line parsing and the call to
       ' SetTableValues. A failure at any of these steps lands in the single Catch below and is
       ' logged with the same configuration-folder message.
       Try

           ' CreateDirectory also creates any missing parent folder, so this one call covers both
           ' the IxlaTra and IxlaTraDesktop levels.
           If Not Directory.Exists(appDataPath & "\IxlaTra\IxlaTraDesktop") Then
               ' Directory.Exists returns False when a file, not a folder, sits at this path.
               ' CreateDirectory then throws, and the load ends through the Catch.
               Directory.CreateDirectory(appDataPath & "\IxlaTra\IxlaTraDesktop")
           End If

           ' appDataPath is imported from Globals_SDKDB and read only at the moment of the load.
           ' It must be set before the first call to GetTableList or to any lookup on an empty
           ' list.
           Dim definitionsFilePath As String = appDataPath & "\IxlaTra\IxlaTraDesktop\CreateTableStatements.txt"
           ' The file is rebuilt from My.Resources.CreateTableStatements on every load. The
           ' embedded resource is therefore the only source of table definitions, and any change
           ' made to the copy on disk is overwritten before it is read.
           If System.IO.File.Exists(definitionsFilePath) Then
               ' If another process holds the file open, Delete or the write below throws, and the
               ' load ends with nothing added to tableList.
               System.IO.File.Delete(definitionsFilePath)
           End If

           ' WriteAllText with no encoding argument writes UTF-8 and creates or replaces the file.
           ' After this line the file holds exactly the resource text.
           System.IO.File.WriteAllText(definitionsFilePath, My.Resources.CreateTableStatements)

           ' Open the file to read from.
           If System.IO.File.Exists(definitionsFilePath) Then

               ' OpenTextFileReader reads UTF-8 by default, which matches what WriteAllText wrote
               ' above.
               Dim fileObj As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(definitionsFilePath)
               ' These buffers are reused for every line. strTempArray holds first the split on
               ' "[", then the split on "{", then each field's split on "]". strTempArray2 holds
               ' the table-name split and later each type split. Each Split call replaces the
               ' whole array, so nothing carries over between lines or fields except through these
               ' reassignments.
               Dim TxtBuffer As String
               Dim tableField As String
               Dim strTempArray() As String
               Dim strTempArray2() As String
               Dim txtbuffer2() As String

               ' The loop has no condition of its own. It ends only through Exit Do at the end of
               ' the file, or through an exception, which skips everything after the loop.
               Do

                   ' StreamReader.ReadLine strips the line break and accepts CR, LF or CR LF
                   ' endings. Each physical line of the resource therefore becomes one table.
                   TxtBuffer = fileObj.ReadLine

                   ' ReadLine returns Nothing only at the end of the file. An empty line comes
                   ' back as an empty string and goes on to the split below.
                   If TxtBuffer Is Nothing Then Exit Do

                   'SubString Code
                   strTempArray = Split(TxtBuffer, "[")

                   ' The table name is the text between the second "[" and the next "]". For a
                   ' line beginning x [a].[bill] { the split on "[" gives "x ", "a]." and "bill]
                   ' {...", and the split on "]" then gives "bill". A line with fewer than two
                   ' "[" has no element 2, and the exception stops the whole load. A blank line
                   ' splits into a single empty piece and also stops the load.
                   strTempArray2 = Split(strTempArray(2), "]")


                   ' A new QBTable for each line keeps every row separate in tableList. Reusing
                   ' one object would make every entry the same table.
                   tableCurrent = New QBTable
                   ' The name is taken exactly as it sits between the brackets, with no trimming
                   ' or case change. SetTableValues matches on this value, so a definition written
                   ' as [ bill] gives " bill" and falls through every Case there.
                   tableCurrent.TableNameDB = strTempArray2(0)


                   'SubString Code
                   strTempArray = Split(TxtBuffer, "{")
                   ' Only the text after the first "{" is searched for fields, so the bracketed
                   ' names before it are not read as fields. If a line has a second "{", anything
                   ' after it falls into a later element and is not read. A line without "{" has
                   ' no element 1 and stops the whole load.
                   txtbuffer2 = Split(strTempArray(1), "[")

                   ' txtbuffer2(0) is the text before the first "[" after "{", and it is skipped.
                   ' After it the pieces alternate field name, then data type, which is why the
                   ' loop starts at 1 and steps by 2. Example: the pieces " ", "RefNumber] ",
                   ' "varchar]20- ", "Amount] ", "decimal" give two fields, RefNumber and Amount.
                   ' The piece count must be odd: one leading piece plus whole pairs. With an
                   ' even count the last name has no type piece, indexField + 1 runs past the end
                   ' and the load stops. With no "[" after "{" the array has one piece, the loop
                   ' does not run and the table has no fields.
                   For indexField = 1 To txtbuffer2.Length - 1 Step 2

                       ' Odd indexes from 1 hold name pieces, and the index after each one holds
                       ' its type piece. tableField is reused for both halves of one field.
                       tableField = txtbuffer2(indexField)
                       ' Dim with New inside the loop body runs the constructor on every pass, so
                       ' each field gets its own QBField.
                       Dim fieldMain As New QBField
                       ' strTempArray can be reused here because the "{" split it held was needed
                       ' only to build txtbuffer2 above.
                       strTempArray = Split(tableField, "]")
                       ' The field name is the text up to the first "]". A name piece with no "]"
                       ' is taken whole.
                       fieldMain.FieldName = strTempArray(0)

                       ' For the last field this index is txtbuffer2.Length - 1 when the piece
                       ' count is odd, which is the highest valid index.
                       tableField = txtbuffer2(indexField + 1)
                       strTempArray2 = Split(tableField, "]")
                       ' Split always returns at least one element, so Length = 1 means the type
                       ' piece has no "]" and carries no length. "decimal" gives DataType
                       ' "decimal", and DataTypeLenght is left unset.
                       If strTempArray2.Length = 1 Then
                           ' DataTypeLenght is not assigned in this branch, so it keeps whatever a
                           ' new QBField holds.
                           fieldMain.DataType = strTempArray2(0)
                       Else
                           ' The type is the text before the first "]". For "varchar]20- " that is
                           ' "varchar", taken the same way as the one-piece branch takes
                           ' "decimal".
                           fieldMain.DataType = strTempArray2(0)
                           Dim strTempArray3() As String
                           ' The length is the text after the "]" up to the first "-", taken as
                           ' it stands with no trimming. For example, "varchar]20- " gives
                           ' DataType "varchar" and DataTypeLenght "20". With no "-" after the
                           ' "]", everything after the "]" is used.
                           strTempArray3 = Split(strTempArray2(1), "-")
                           ' The length stays a String. "20" is not parsed, so any text between
                           ' the "]" and the first "-" is stored as it stands.
                           fieldMain.DataTypeLenght = strTempArray3(0)
                       End If

                       ' Fields keep the order they have on the line, left to right after the
                       ' first "{".
                       tableCurrent.GetFieldList.Add(fieldMain)

                   Next

                   ' There is no check for a repeated TableNameDB. A name on two lines gives two
                   ' tables, and the lookups return the first.
                   tableList.Add(tableCurrent)

               Loop

               ' From here on the catalogue is built only in memory. Nothing writes the file again
               ' until the next load.
               fileObj.Close()

               'Insert Bogus Tables
               Dim item As New QBTable
               ' Preferences and Host are added here by hand with no fields. This happens after
               ' the file is read and before SetTableValues, whose "Preferences" and "Host" cases
               ' then finish them. Their Name and TableNameEnumValue are set here and again
               ' there.
               item.Name = "Preferences"
               item.TableNameDB = "Preferences"
               item.TableNameEnumValue = qbTableName.Preferences
               ' Preferences and Host are added after every file row, so they are the last two
               ' entries. A file row with the same TableNameDB would be found first by
               ' GetTableByTableNameDB.
               tableList.Add(item)

               ' Host is set up the same way as Preferences and comes right after it in the list.
               Dim item1 As New QBTable
               item1.Name = "Host"
               item1.TableNameDB = "Host"
               item1.TableNameEnumValue = qbTableName.Host
               tableList.Add(item1)

               'Set Global Table Properties
               SetTableValues()

               ' Reached only when the whole file was read. Every failure above leaves this
               ' False, so GetTableList will call LoadQBTables again. SetTableValues, called just
               ' above, swallows its own errors, so this line runs even when some tables were
               ' left unset.
               tablesLoaded = True

           Else
               ' Reached only if the file is missing right after the write above succeeded. No
               ' line has been read yet, so the name in this message is whatever a fresh QBTable
               ' holds, and tableList is left as it was.
               gLog.LogEntry(gError, "You need to set the location for the configuration folder. LoadQBTables: " & tableCurrent.TableNameDB, "SDKDB", False)
               ' Returning here skips tablesLoaded = True, so GetTableList tries the whole load
               ' again on its next call.
               Return
           End If

       Catch ex As Exception
           ' This Catch covers every failure inside the Try, including errors in the line parsing.
           ' tableCurrent names the last table started. The load does not retry on its own; only a
           ' later GetTableList call, or a lookup on an empty list, starts it again.
           gLog.LogEntry(gError, "You need to set the location for the configuration folder. LoadQBTables:" & tableCurrent.TableNameDB & ". " & ex.Message, "SDKDB", False)
       End Try

   End Sub

   ''' <summary>
   ''' Gives each table read from the file its display Name, type flags, allowed operations,
   ''' minimum version and child tables. Tables are matched on TableNameDB exactly as stored. A
   ''' table whose TableNameDB has no Case here keeps only its TableNameDB and fields, and is never
   ''' given a Name. Child tables are attached in two ways. The seven shared tables go through the
   ''' variables below, which depend on list order. The rest go through GetTableByTableNameDB,
   ''' which searches the whole list and so works in any order, but passes Nothing to
   ''' ChildTables.Add when the name is not in the list.
   ''' </summary>
   Private Sub SetTableValues()

       ' These seven variables are filled only when the loop below reaches the matching row.
       ' Every shared child table must therefore come earlier in tableList than any parent that
       ' adds it. A parent reached first adds the variable before it has been assigned, so it
       ' does not get the shared table. tableList keeps the order of lines in
       ' CreateTableStatements, so that file order is what this depends on. The variables are
       ' local and start over on every call.
       Dim _appliedToTxnRetTable As QBTable
       Dim _linkedTxnRetTable As QBTable
       Dim _itemLineRetTable As QBTable
       Dim _itemGroupLineRetTable As QBTable
       Dim _expenseLineRetTable As QBTable
       Dim _salesOrPurchaseRetTable As QBTable
       Dim _salesAndPurchaseRetTable As QBTable

       ' One Try covers both passes. An exception in any Case stops the first pass at that table,
       ' and the second pass that sets QBOEVersion does not run at all.
       Try

           Dim item As New QBTable

           ' One pass over every table. Each Case changes the table in the list through newItem.
           ' Nothing may be added to or removed from tableList inside this loop or the lookups it
           ' calls, or the enclosing For Each throws.
           For Each itemLoop As QBTable In tableList

               ' Only the first matching Case runs and there is no Case Else. A TableNameDB with
               ' no label is passed over without error.
               Select Case itemLoop.TableNameDB
                   Case "appliedtotxnret"
                       ' newItem is declared inside the Case block, with its type inferred from
                       ' itemLoop, so each branch can declare the same name again without a clash.
                       Dim newItem = itemLoop
                       newItem.Name = "Applied To Txn Ret"
                       ' The seven shared tables, like every other ret table in this method, get
                       ' qbGroup instead of an enum member of their own.
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       ' SelectableVersion values set in this method run from 0 to 12. Child
                       ' tables, Entity and Items get 0.
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       ' The seven shared tables set IsTxn False even though their parents are
                       ' transactions. The per-parent line tables such as creditmemolineret set it
                       ' True.
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       ' No Case adds children to a shared table, so each of the seven appears
                       ' here only as a child.
                       newItem.CanSelectChildren = False
                       ' ParentName "Multiple" together with IsShared marks a child table that is
                       ' attached to several parent tables below instead of to one named parent.
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches billpaymentcheck,
                       ' billpaymentcreditcard and receivepayment, which add this variable as a
                       ' child.
                       _appliedToTxnRetTable = itemLoop
                       ' Setting newItem to Nothing only clears the local variable. The table
                       ' stays in tableList with the values set above.
                       newItem = Nothing
                   Case "linkedtxnret"
                       Dim newItem = itemLoop
                       ' Every table that adds Linked Txn Ret as a child also sets HasLinkedTxns
                       ' True.
                       newItem.Name = "Linked Txn Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches bill, creditmemo, estimate,
                       ' invoice, itemreceipt, purchaseorder, salesorder and vendorcredit, which
                       ' add this variable as a child.
                       _linkedTxnRetTable = itemLoop
                       newItem = Nothing
                   Case "itemlineret"
                       Dim newItem = itemLoop
                       ' bill, check, creditcardcharge, creditcardcredit, itemreceipt and
                       ' vendorcredit each add all three of Item Line Ret, Item Group Line Ret and
                       ' Expense Line Ret, always in that order.
                       newItem.Name = "Item Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches bill, check, creditcardcharge,
                       ' creditcardcredit, itemreceipt and vendorcredit, which add this variable
                       ' as a child.
                       _itemLineRetTable = itemLoop
                       newItem = Nothing
                   Case "itemgrouplineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Group Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches bill, check, creditcardcharge,
                       ' creditcardcredit, itemreceipt and vendorcredit. itemgroup reaches the
                       ' same table by name, so its order does not matter.
                       _itemGroupLineRetTable = itemLoop
                       newItem = Nothing
                   Case "expenselineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Expense Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches bill, check, creditcardcharge,
                       ' creditcardcredit, itemreceipt and vendorcredit, which add this variable
                       ' as a child.
                       _expenseLineRetTable = itemLoop
                       newItem = Nothing
                   Case "salesorpurchaseret"
                       Dim newItem = itemLoop
                       ' itemnoninventory, itemothercharge and itemservice each add Sales and
                       ' Purchase Ret first and Sales or Purchase Ret second.
                       newItem.Name = "Sales or Purchase Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches itemnoninventory,
                       ' itemothercharge and itemservice, which add this variable as a child.
                       _salesOrPurchaseRetTable = itemLoop
                       newItem = Nothing
                   Case "salesandpurchaseret"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales and Purchase Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Multiple"
                       newItem.IsShared = True
                       ' Must be assigned before the loop reaches itemnoninventory,
                       ' itemothercharge and itemservice, which add this variable as a child.
                       _salesAndPurchaseRetTable = itemLoop
                       newItem = Nothing
                   Case "creditmemolineret"
                       Dim newItem = itemLoop
                       ' Neither this table nor creditmemolinegroupret sets IsShared. Each has the
                       ' single parent named in ParentName and is reached by name from the
                       ' creditmemo Case.
                       newItem.Name = "Credit Memo Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       ' Line tables owned by one transaction set IsTxn True, unlike the seven
                       ' shared tables above.
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Credit Memo"
                       newItem = Nothing
                   Case "creditmemolinegroupret"
                       Dim newItem = itemLoop
                       newItem.Name = "Credit Memo Line Group Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Credit Memo"
                       newItem = Nothing
                   ' Case labels must match TableNameDB exactly as stored. These two use the
                   ' capitalised names given to the hand-added tables in LoadQBTables.
                   Case "Preferences"
                       ' Preferences and Host get no HasDataExts and no Insert, Update, Delete or
                       ' Refresh settings here. Those keep whatever the QBTable held after
                       ' LoadQBTables created it.
                       Dim newItem = itemLoop
                       newItem.Name = "Preferences"
                       newItem.TableNameEnumValue = qbTableName.Preferences
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       ' TableNameQB is first given to the hand-added tables here. LoadQBTables
                       ' set only Name, TableNameDB and TableNameEnumValue.
                       newItem.TableNameQB = "Preferences"
                       ' Setting TableNameDB to the value the Case just matched leaves it
                       ' unchanged. The same is true of the TableNameDB line in every other Case
                       ' that sets it.
                       newItem.TableNameDB = "Preferences"
                       newItem = Nothing
                   Case "Host"
                       Dim newItem = itemLoop
                       newItem.Name = "Host"
                       newItem.TableNameEnumValue = qbTableName.Host
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.CanSelectChildren = False
                       newItem.TableNameQB = "Host"
                       newItem.TableNameDB = "Host"
                       newItem = Nothing
                   Case "account"
                       Dim newItem = itemLoop
                       ' Account shows the full pattern for a plain list table: a
                       ' SelectableVersion, the four type flags, HasDataExts, a capitalised
                       ' TableNameQB and all four operation flags. A table whose Case leaves out
                       ' one of these keeps the value it already had.
                       newItem.Name = "Account"
                       newItem.TableNameEnumValue = qbTableName.Account
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       ' TableNameQB is kept apart from TableNameDB. For most tables it is the
                       ' same words capitalised, as Account for account or DataExtDef for
                       ' dataextdef.
                       newItem.TableNameQB = "Account"
                       newItem.TableNameDB = "account"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "bill"
                       Dim newItem = itemLoop
                       newItem.Name = "Bill"
                       newItem.TableNameEnumValue = qbTableName.Bill
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       ' Bill relies on linkedtxnret, itemlineret, itemgrouplineret and
                       ' expenselineret having been reached earlier in this loop.
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.ChildTables.Add(_itemLineRetTable)
                       newItem.ChildTables.Add(_itemGroupLineRetTable)
                       newItem.ChildTables.Add(_expenseLineRetTable)
                       newItem.TableNameQB = "Bill"
                       newItem.TableNameDB = "bill"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "billpaymentcheck"
                       ' newItem6 is only a differently named local. It is used exactly like
                       ' newItem in the other Cases.
                       Dim newItem6 = itemLoop
                       newItem6.Name = "Bill Payment Check"
                       newItem6.TableNameEnumValue = qbTableName.BillPaymentCheck
                       newItem6.SelectableVersion = 2
                       newItem6.IsAggregate = False
                       newItem6.IsTxn = True
                       newItem6.HasLineItems = True
                       ' HasLineItems is True and HasLinkedTxns False. The one child added below
                       ' is the shared applied-to table.
                       newItem6.HasLinkedTxns = False
                       newItem6.HasDataExts = True
                       newItem6.CanSelectChildren = False
                       newItem6.ParentName = "Bill Payment"
                       ' Both bill payment tables set ParentName "Bill Payment" and add the
                       ' shared table held in _appliedToTxnRetTable.
                       newItem6.ChildTables.Add(_appliedToTxnRetTable)
                       newItem6.TableNameQB = "BillPaymentCheck"
                       newItem6.TableNameDB = "billpaymentcheck"
                       newItem6.InsertAllows = True
                       newItem6.UpdateAllows = True
                       newItem6.DeleteAllows = True
                       newItem6.RefreshAllows = True
                       newItem6 = Nothing
                       item.ChildTables.Add(itemLoop)
                   Case "billpaymentcreditcard"
                       Dim newItem6 = itemLoop
                       newItem6.Name = "Bill Payment Credit Card"
                       newItem6.TableNameEnumValue = qbTableName.BillPaymentCreditCard
                       newItem6.SelectableVersion = 2
                       newItem6.IsAggregate = False
                       newItem6.IsTxn = True
                       newItem6.HasLineItems = True
                       newItem6.HasLinkedTxns = False
                       ' This variant differs from billpaymentcheck in two flags: HasDataExts
                       ' False here and UpdateAllows False below.
                       newItem6.HasDataExts = False
                       newItem6.CanSelectChildren = False
                       newItem6.ParentName = "Bill Payment"
                       newItem6.ChildTables.Add(_appliedToTxnRetTable)
                       newItem6.TableNameQB = "BillPaymentCreditCard"
                       newItem6.TableNameDB = "billpaymentcreditcard"
                       newItem6.InsertAllows = True
                       newItem6.UpdateAllows = False
                       newItem6.DeleteAllows = True
                       newItem6.RefreshAllows = True
                       newItem6 = Nothing
                       item.ChildTables.Add(itemLoop)
                   Case "charge"
                       Dim newItem = itemLoop
                       newItem.Name = "Charge"
                       newItem.TableNameEnumValue = qbTableName.Charge
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       ' Charge sets HasLinkedTxns True but adds no child tables in this Case.
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       newItem.TableNameQB = "Charge"
                       newItem.TableNameDB = "charge"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "check"
                       Dim newItem = itemLoop
                       newItem.Name = "Check"
                       newItem.TableNameEnumValue = qbTableName.Check
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       ' Check sets HasLinkedTxns False and adds no Linked Txn Ret. bill adds the
                       ' same three line tables plus Linked Txn Ret.
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.ChildTables.Add(_itemLineRetTable)
                       newItem.ChildTables.Add(_itemGroupLineRetTable)
                       newItem.ChildTables.Add(_expenseLineRetTable)
                       newItem.TableNameQB = "Check"
                       newItem.TableNameDB = "check"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "class"
                       Dim newItem = itemLoop
                       newItem.Name = "Class"
                       ' Class is a VB keyword, so the enum member must be written in brackets as
                       ' [Class].
                       newItem.TableNameEnumValue = qbTableName.[Class]
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Class"
                       newItem.TableNameDB = "class"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       ' Class, currency and inventorysite each allow insert, update and refresh
                       ' but not delete.
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "creditcardcharge"
                       Dim newItem = itemLoop
                       newItem.Name = "Credit Card Charge"
                       newItem.TableNameEnumValue = qbTableName.CreditCardCharge
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.ChildTables.Add(_itemLineRetTable)
                       newItem.ChildTables.Add(_itemGroupLineRetTable)
                       newItem.ChildTables.Add(_expenseLineRetTable)
                       newItem.TableNameQB = "CreditCardCharge"
                       newItem.TableNameDB = "creditcardcharge"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "creditcardcredit"
                       Dim newItem = itemLoop
                       newItem.Name = "Credit Card Credit"
                       newItem.TableNameEnumValue = qbTableName.CreditCardCredit
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.ChildTables.Add(_itemLineRetTable)
                       newItem.ChildTables.Add(_itemGroupLineRetTable)
                       newItem.ChildTables.Add(_expenseLineRetTable)
                       newItem.TableNameQB = "CreditCardCredit"
                       newItem.TableNameDB = "creditcardcredit"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "creditmemo"
                       Dim newItem = itemLoop
                       newItem.Name = "Credit Memo"
                       newItem.TableNameEnumValue = qbTableName.CreditMemo
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       ' The two credit memo line tables are found by name, so they may sit
                       ' anywhere in the list. _linkedTxnRetTable still needs linkedtxnret to
                       ' come earlier.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("creditmemolineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("creditmemolinegroupret"))
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.TableNameQB = "CreditMemo"
                       newItem.TableNameDB = "creditmemo"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "customermsg"
                       Dim newItem = itemLoop
                       ' The display Name "Customer Message" is worded differently from
                       ' TableNameQB "CustomerMsg", so GetTableByName needs the former.
                       newItem.Name = "Customer Message"
                       newItem.TableNameEnumValue = qbTableName.CustomerMessage
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "CustomerMsg"
                       newItem.TableNameDB = "customermsg"
                       newItem.InsertAllows = True
                       ' customertype, jobtype, paymentmethod, payrollitemwage, shipmethod,
                       ' vendortype, arrefundcreditcard, billpaymentcreditcard and vehiclemileage
                       ' set the same pattern as customermsg: insert, delete and refresh allowed,
                       ' update not.
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "customertype"
                       Dim newItem = itemLoop
                       newItem.Name = "Customer Type"
                       newItem.TableNameEnumValue = qbTableName.CustomerType
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "CustomerType"
                       newItem.TableNameDB = "customertype"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "standardterms"
                       Dim newItem = itemLoop
                       newItem.Name = "Standard Terms"
                       newItem.TableNameEnumValue = qbTableName.StandardTerms
                       newItem.SelectableVersion = 1
                       ' IsAggregate is True here on a child of Terms. The four Entity children,
                       ' employee, customer, othername and vendor, set it True as well, while
                       ' terms itself sets it False.
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       ' ParentName holds the parent's display Name ("Terms"), not its
                       ' TableNameDB ("terms"). A change to the parent's Name needs the same
                       ' change here. The same holds for "Entity", "Items", "Credit Memo",
                       ' "Estimate", "Invoice" and the other parent names below.
                       newItem.ParentName = "Terms"
                       newItem.TableNameQB = "StandardTerms"
                       newItem.TableNameDB = "standardterms"
                       newItem.InsertAllows = True
                       ' Both terms children allow only insert and refresh, the same operations as
                       ' their parent terms.
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "datedriventerms"
                       Dim newItem = itemLoop
                       newItem.Name = "Date Driven Terms"
                       newItem.TableNameEnumValue = qbTableName.DateDrivenTerms
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Terms"
                       newItem.TableNameQB = "DateDrivenTerms"
                       newItem.TableNameDB = "datedriventerms"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "terms"
                       Dim newItem = itemLoop
                       newItem.Name = "Terms"
                       newItem.TableNameEnumValue = qbTableName.Terms
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       ' Only terms, entity and items set CanSelectChildren to True. Their
                       ' children set ParentName back to the parent's Name.
                       newItem.CanSelectChildren = True
                       ' GetTableByTableNameDB scans tableList from the start while this For Each
                       ' is still on terms. Reading the list in a nested loop is allowed, so
                       ' standardterms and datedriventerms are found wherever they sit in the
                       ' file.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("standardterms"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("datedriventerms"))
                       newItem.TableNameQB = "Terms"
                       newItem.TableNameDB = "terms"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "depositlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Deposit Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       ' Deposit's two line tables set IsTxn True but, unlike the credit memo
                       ' lines, get no ParentName or CanSelectChildren here. Their only link to
                       ' deposit is its ChildTables entries.
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "cashbackinforet"
                       Dim newItem = itemLoop
                       newItem.Name = "Cash Back Info Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "deposit"
                       Dim newItem = itemLoop
                       newItem.Name = "Deposit"
                       newItem.TableNameEnumValue = qbTableName.Deposit
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("depositlineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("cashbackinforet"))
                       newItem.TableNameQB = "Deposit"
                       newItem.TableNameDB = "deposit"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "employeepayrollinforet"
                       Dim newItem = itemLoop
                       newItem.Name = "Employee Payroll Info Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "earningsret"
                       Dim newItem = itemLoop
                       newItem.Name = "Earnings Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "additionalnotesret"
                       Dim newItem = itemLoop
                       newItem.Name = "Additional Notes Ret"
                       ' employee, customer and vendor each add additionalnotesret as a child, and
                       ' employee and customer add additionalcontactret. Neither sets IsShared or
                       ' ParentName the way the seven shared tables do, so the same table sits in
                       ' several ChildTables lists with nothing on it to say so.
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "additionalcontactret"
                       Dim newItem = itemLoop
                       newItem.Name = "Additional Contact Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "contactsret"
                       Dim newItem = itemLoop
                       ' The Name "Contact Ret" drops the s of contactsret, so a lookup by Name
                       ' must use it exactly as written here.
                       newItem.Name = "Contact Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "employee"
                       Dim newItem = itemLoop
                       newItem.Name = "Employee"
                       newItem.TableNameEnumValue = qbTableName.Employee
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Entity"
                       ' Employee's children are found by name, so additionalcontactret,
                       ' earningsret and additionalnotesret need not come before employee in the
                       ' file.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("additionalcontactret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("earningsret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("additionalnotesret"))
                       newItem.TableNameQB = "Employee"
                       newItem.TableNameDB = "employee"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "shiptoaddressret"
                       Dim newItem = itemLoop
                       ' Ship To Address Ret is added as a child only by customer.
                       newItem.Name = "Ship To Address Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "customer"
                       Dim newItem = itemLoop
                       newItem.Name = "Customer"
                       newItem.TableNameEnumValue = qbTableName.Customer
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       ' Customer adds four children in this order: ship-to address, additional
                       ' contacts, contacts, additional notes.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("shiptoaddressret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("additionalcontactret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("contactsret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("additionalnotesret"))
                       newItem.ParentName = "Entity"
                       newItem.TableNameQB = "Customer"
                       newItem.TableNameDB = "customer"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "othername"
                       Dim newItem = itemLoop
                       newItem.Name = "Other Name"
                       newItem.TableNameEnumValue = qbTableName.OtherName
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       ' Other Name is the one Entity child that adds no child tables of its own.
                       newItem.ParentName = "Entity"
                       newItem.TableNameQB = "OtherName"
                       newItem.TableNameDB = "othername"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "vendor"
                       Dim newItem = itemLoop
                       ' Vendor adds only additionalnotesret, the one child it has in common with
                       ' both employee and customer.
                       newItem.Name = "Vendor"
                       newItem.TableNameEnumValue = qbTableName.Vendor
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Entity"
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("additionalnotesret"))
                       newItem.TableNameQB = "Vendor"
                       newItem.TableNameDB = "vendor"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "entity"
                       Dim newItem = itemLoop
                       newItem.Name = "Entity"
                       newItem.TableNameEnumValue = qbTableName.Entity
                       ' Entity and Items are the two parents that set SelectableVersion 0
                       ' together with CanSelectChildren True. Terms, the third selecting parent,
                       ' uses 1.
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = True
                       ' Entity itself allows only refresh, while its four children each allow
                       ' insert, update and delete and set ParentName "Entity".
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("vendor"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("othername"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("customer"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("employee"))
                       newItem.TableNameQB = "Entity"
                       newItem.TableNameDB = "entity"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "estimatelineret"
                       ' Both estimate line tables set ParentName "Estimate" and are reached from
                       ' the estimate Case by name, so their file position relative to estimate
                       ' does not matter.
                       Dim newItem = itemLoop
                       newItem.Name = "Estimate Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Estimate"
                       newItem = Nothing
                   Case "estimatelinegroupret"
                       Dim newItem = itemLoop
                       newItem.Name = "Estimate Line Group Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Estimate"
                       newItem = Nothing
                   Case "estimate"
                       Dim newItem = itemLoop
                       newItem.Name = "Estimate"
                       newItem.TableNameEnumValue = qbTableName.Estimate
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       ' Estimate adds Linked Txn Ret first and its own line tables after, with
                       ' the group table ahead of the line table. Invoice adds its line and group
                       ' tables first and Linked Txn Ret last.
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("estimatelinegroupret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("estimatelineret"))
                       newItem.TableNameQB = "Estimate"
                       newItem.TableNameDB = "estimate"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "inventoryadjustmentlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Inventory Adjustment Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "inventoryadjustment"
                       Dim newItem = itemLoop
                       newItem.Name = "Inventory Adjustment"
                       newItem.TableNameEnumValue = qbTableName.InventoryAdjustment
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       ' inventoryadjustmentlineret sets no ParentName, so the link from that line
                       ' table back to Inventory Adjustment exists only in this ChildTables entry.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("inventoryadjustmentlineret"))
                       newItem.TableNameQB = "InventoryAdjustment"
                       newItem.TableNameDB = "inventoryadjustment"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "invoicelinegroupret"
                       Dim newItem = itemLoop
                       newItem.Name = "Invoice Line Group Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Invoice"
                       newItem = Nothing
                   Case "invoicelineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Invoice Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Invoice"
                       newItem = Nothing
                   Case "invoice"
                       Dim newItem = itemLoop
                       newItem.Name = "Invoice"
                       newItem.TableNameEnumValue = qbTableName.Invoice
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("invoicelineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("invoicelinegroupret"))
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.TableNameQB = "Invoice"
                       newItem.TableNameDB = "invoice"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemdiscount"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Discount"
                       newItem.TableNameEnumValue = qbTableName.ItemDiscount
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.TableNameQB = "ItemDiscount"
                       newItem.TableNameDB = "itemdiscount"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemfixedasset"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Fixed Asset"
                       newItem.TableNameEnumValue = qbTableName.ItemFixedAsset
                       ' SelectableVersion 3 sets Item Fixed Asset apart from the other Items
                       ' children, which use 1 or 2. Its Name is also absent from the QBOEVersion
                       ' list at the end of this method.
                       newItem.SelectableVersion = 3
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.TableNameQB = "ItemFixedAsset"
                       newItem.TableNameDB = "itemfixedasset"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemgroup"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Group"
                       newItem.TableNameEnumValue = qbTableName.ItemGroup
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       ' itemgrouplineret is both a shared table, held in _itemGroupLineRetTable
                       ' for the transaction parents, and a named child of itemgroup. It therefore
                       ' appears under both kinds of parent.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemgrouplineret"))
                       newItem.TableNameQB = "ItemGroup"
                       newItem.TableNameDB = "itemgroup"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "iteminventory"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Inventory"
                       newItem.TableNameEnumValue = qbTableName.ItemInventory
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.TableNameQB = "ItemInventory"
                       newItem.TableNameDB = "iteminventory"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "iteminventoryassemblylineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Inventory Assembly Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       ' HasDataExts is True on this line table and on itemsalestaxrefret. The
                       ' other line tables either set it False or leave it unset.
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Item Inventory Assembly"
                       newItem = Nothing
                   Case "iteminventoryassembly"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Inventory Assembly"
                       newItem.TableNameEnumValue = qbTableName.ItemInventoryAssembly
                       ' Item Inventory Assembly uses SelectableVersion 2, against 1 for Item
                       ' Inventory.
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("iteminventoryassemblylineret"))
                       newItem.TableNameQB = "ItemInventoryAssembly"
                       newItem.TableNameDB = "iteminventoryassembly"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemnoninventory"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Non Inventory"
                       newItem.TableNameEnumValue = qbTableName.ItemNonInventory
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       ' These two variables need salesandpurchaseret and salesorpurchaseret
                       ' earlier in the list. itemothercharge and itemservice add the same pair.
                       newItem.ChildTables.Add(_salesAndPurchaseRetTable)
                       newItem.ChildTables.Add(_salesOrPurchaseRetTable)
                       newItem.TableNameQB = "ItemNonInventory"
                       newItem.TableNameDB = "itemnoninventory"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemothercharge"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Other Charge"
                       newItem.TableNameEnumValue = qbTableName.ItemOtherCharge
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.ChildTables.Add(_salesAndPurchaseRetTable)
                       newItem.ChildTables.Add(_salesOrPurchaseRetTable)
                       newItem.TableNameQB = "ItemOtherCharge"
                       newItem.TableNameDB = "itemothercharge"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itempayment"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Payment"
                       newItem.TableNameEnumValue = qbTableName.ItemPayment
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       ' Five Items children set HasDataExts False: itemgroup, itempayment,
                       ' itemsalestax, itemsalestaxgroup and itemsubtotal. The other seven set it
                       ' True.
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.TableNameQB = "ItemPayment"
                       newItem.TableNameDB = "itempayment"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemsalestax"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Sales Tax"
                       newItem.TableNameEnumValue = qbTableName.ItemSalesTax
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       ' InternationalSupport is set only on itemsalestax, itemsalestaxgroup,
                       ' salestaxcode and salestaxpaymentcheck. Every other table keeps whatever
                       ' value it already had.
                       newItem.InternationalSupport = qbEnumInternationalSupport.qbNationalUSOnly
                       newItem.TableNameQB = "ItemSalesTax"
                       newItem.TableNameDB = "itemsalestax"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemsalestaxrefret"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Sales Tax Ref Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       ' The link is held both ways. ParentName "Item Sales Tax Group" points at
                       ' the itemsalestaxgroup Case, and that Case adds this table to its
                       ' ChildTables by name.
                       newItem.ParentName = "Item Sales Tax Group"
                       newItem = Nothing
                   Case "itemsalestaxgroup"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Sales Tax Group"
                       newItem.TableNameEnumValue = qbTableName.ItemSalesTaxGroup
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.InternationalSupport = qbEnumInternationalSupport.qbNationalUSOnly
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemsalestaxrefret"))
                       newItem.TableNameQB = "ItemSalesTaxGroup"
                       newItem.TableNameDB = "itemsalestaxgroup"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemservice"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Service"
                       ' Besides Items itself, Item Service is the only Items child whose Name
                       ' appears in the QBOEVersion list at the end of this method.
                       newItem.TableNameEnumValue = qbTableName.ItemService
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.ChildTables.Add(_salesAndPurchaseRetTable)
                       newItem.ChildTables.Add(_salesOrPurchaseRetTable)
                       newItem.TableNameQB = "ItemService"
                       newItem.TableNameDB = "itemservice"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemsubtotal"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Subtotal"
                       newItem.TableNameEnumValue = qbTableName.ItemSubtotal
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Items"
                       newItem.TableNameQB = "ItemSubtotal"
                       newItem.TableNameDB = "itemsubtotal"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "items"
                       Dim newItem = itemLoop
                       newItem.Name = "Items"
                       ' The enum member is qbTableName.Item, singular, while Name and TableNameQB
                       ' are "Items".
                       newItem.TableNameEnumValue = qbTableName.Item
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = True
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = True
                       ' Items adds all twelve item tables by name, and each of them sets
                       ' ParentName "Items". RefreshAllows is never assigned for Items, so it
                       ' keeps whatever value the table already had.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemdiscount"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemfixedasset"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemgroup"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("iteminventory"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("iteminventoryassembly"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemnoninventory"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemothercharge"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itempayment"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemsalestax"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemsalestaxgroup"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemservice"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("itemsubtotal"))
                       newItem.TableNameQB = "Items"
                       newItem.TableNameDB = "items"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "itemreceipt"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Receipt"
                       newItem.TableNameEnumValue = qbTableName.ItemReceipt
                       ' Item Receipt uses SelectableVersion 3, higher than bill's 2, although
                       ' both add the same four children in the same order.
                       newItem.SelectableVersion = 3
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       newItem.CanSelectChildren = False
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.ChildTables.Add(_itemLineRetTable)
                       newItem.ChildTables.Add(_itemGroupLineRetTable)
                       newItem.ChildTables.Add(_expenseLineRetTable)
                       newItem.TableNameQB = "ItemReceipt"
                       newItem.TableNameDB = "itemreceipt"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "jobtype"
                       Dim newItem = itemLoop
                       newItem.Name = "Job Type"
                       newItem.TableNameEnumValue = qbTableName.JobType
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "JobType"
                       newItem.TableNameDB = "jobtype"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "journalcreditlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Journal Credit Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       ' Both journal line tables set HasLinkedTxns True with IsTxn False and no
                       ' ParentName. journalentry adds them by name, credit lines first.
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "journaldebitlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Journal Debit Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "journalentry"
                       Dim newItem = itemLoop
                       newItem.Name = "Journal Entry"
                       newItem.TableNameEnumValue = qbTableName.JournalEntry
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("journalcreditlineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("journaldebitlineret"))
                       newItem.TableNameQB = "JournalEntry"
                       newItem.TableNameDB = "journalentry"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "paymentmethod"
                       Dim newItem = itemLoop
                       newItem.Name = "Payment Method"
                       newItem.TableNameEnumValue = qbTableName.PaymentMethod
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "PaymentMethod"
                       newItem.TableNameDB = "paymentmethod"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "payrollitemwage"
                       Dim newItem = itemLoop
                       newItem.Name = "Payroll Item Wage"
                       newItem.TableNameEnumValue = qbTableName.PayrollItemWage
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "PayrollItemWage"
                       newItem.TableNameDB = "payrollitemwage"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "payrollitemnonwage"
                       Dim newItem = itemLoop
                       newItem.Name = "Payroll Item Non Wage"
                       newItem.TableNameEnumValue = qbTableName.PayrollItemNonWage
                       newItem.SelectableVersion = 3
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "PayrollItemNonWage"
                       newItem.TableNameDB = "payrollitemnonwage"
                       ' Payroll Item Non Wage allows refresh only. payrollitemwage above also
                       ' allows insert and delete.
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "purchaseorderlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Purchase Order Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Purchase Order"
                       newItem = Nothing
                   Case "purchaseorderlinegroupret"
                       Dim newItem = itemLoop
                       newItem.Name = "Purchase Order Line Group Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Purchase Order"
                       newItem = Nothing
                   Case "purchaseorder"
                       Dim newItem = itemLoop
                       newItem.Name = "Purchase Order"
                       newItem.TableNameEnumValue = qbTableName.PurchaseOrder
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("purchaseorderlineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("purchaseorderlinegroupret"))
                       newItem.TableNameQB = "PurchaseOrder"
                       newItem.TableNameDB = "purchaseorder"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "receivepayment"
                       Dim newItem = itemLoop
                       newItem.Name = "Receive Payment"
                       newItem.TableNameEnumValue = qbTableName.ReceivePayment
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       ' Needs appliedtotxnret to come earlier in the list than receivepayment.
                       newItem.ChildTables.Add(_appliedToTxnRetTable)
                       newItem.TableNameQB = "ReceivePayment"
                       newItem.TableNameDB = "receivepayment"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "receivepaymenttodeposit"
                       Dim newItem = itemLoop
                       newItem.Name = "Receive Payment to Deposit"
                       newItem.TableNameEnumValue = qbTableName.ReceivePaymentToDeposit
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       ' Compared with receivepayment, this table has IsTxn, HasLineItems and
                       ' HasDataExts False, and insert, update and delete all disallowed. Both use
                       ' SelectableVersion 2.
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "ReceivePaymentToDeposit"
                       newItem.TableNameDB = "receivepaymenttodeposit"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "salesorderlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Order Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Sales Order"
                       newItem = Nothing
                   Case "salesorderlinegroupret"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Order Line Group Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Sales Order"
                       newItem = Nothing
                   Case "salesorder"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Order"
                       newItem.TableNameEnumValue = qbTableName.SalesOrder
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = True
                       ' ProductRequired is set only for salesorder. Every other table keeps
                       ' whatever value it already had.
                       newItem.ProductRequired = qbProductType.qbProductPremier
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("salesorderlineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("salesorderlinegroupret"))
                       newItem.TableNameQB = "SalesOrder"
                       newItem.TableNameDB = "salesorder"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "salesreceiptlineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Receipt Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Sales Receipt"
                       newItem = Nothing
                   Case "salesreceiptlinegroupret"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Receipt Line Group Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ParentName = "Sales Receipt"
                       newItem = Nothing
                   Case "salesreceipt"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Receipt"
                       ' Sales Receipt adds only its two line tables, found by name, with no
                       ' Linked Txn Ret, and sets HasLinkedTxns False to match.
                       newItem.TableNameEnumValue = qbTableName.SalesReceipt
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = True
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("salesreceiptlineret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("salesreceiptlinegroupret"))
                       newItem.TableNameQB = "SalesReceipt"
                       newItem.TableNameDB = "salesreceipt"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "salesrep"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Rep"
                       ' Sales Rep allows all four operations, while small list tables such as
                       ' shipmethod and jobtype disallow update.
                       newItem.TableNameEnumValue = qbTableName.SalesRep
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "SalesRep"
                       newItem.TableNameDB = "salesrep"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "salestaxcode"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Tax Code"
                       newItem.TableNameEnumValue = qbTableName.SalesTaxCode
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.InternationalSupport = qbEnumInternationalSupport.qbNationalUSOnly
                       newItem.TableNameQB = "SalesTaxCode"
                       newItem.TableNameDB = "salestaxcode"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "salestaxpaymentchecklineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Tax Payment Check Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       ' HasLinkedTxns is True here, as on the two journal line tables.
                       newItem.HasLinkedTxns = True
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "salestaxpaymentcheck"
                       Dim newItem = itemLoop
                       newItem.Name = "Sales Tax Payment Check"
                       ' The enum member is SalesTaxPaymentChecks, with a final s that Name and
                       ' TableNameQB lack. A search by enum value must use the plural member.
                       newItem.TableNameEnumValue = qbTableName.SalesTaxPaymentChecks
                       newItem.SelectableVersion = 3
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.InternationalSupport = qbEnumInternationalSupport.qbNationalUSOnly
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("salestaxpaymentchecklineret"))
                       newItem.TableNameQB = "SalesTaxPaymentCheck"
                       newItem.TableNameDB = "salestaxpaymentcheck"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "shipmethod"
                       Dim newItem = itemLoop
                       newItem.Name = "Ship Method"
                       newItem.TableNameEnumValue = qbTableName.ShipMethod
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "ShipMethod"
                       newItem.TableNameDB = "shipmethod"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "template"
                       Dim newItem = itemLoop
                       newItem.Name = "Template"
                       newItem.TableNameEnumValue = qbTableName.Template
                       ' SelectableVersion 3 is also used by itemfixedasset, itemreceipt,
                       ' payrollitemnonwage and salestaxpaymentcheck.
                       newItem.SelectableVersion = 3
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Template"
                       newItem.TableNameDB = "template"
                       ' Template, DataExtDef, Company, Transaction, ItemSites, ListMerge and
                       ' Items never assign RefreshAllows here, so each keeps whatever value it
                       ' already had.
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "timetracking"
                       Dim newItem = itemLoop
                       newItem.Name = "Time Tracking"
                       newItem.TableNameEnumValue = qbTableName.TimeTracking
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       ' Time Tracking is a transaction table with no line items and no children,
                       ' and it allows all four operations.
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "TimeTracking"
                       newItem.TableNameDB = "timetracking"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "todo"
                       Dim newItem = itemLoop
                       newItem.Name = "To Do"
                       newItem.TableNameEnumValue = qbTableName.ToDo
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "ToDo"
                       newItem.TableNameDB = "todo"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "vendorcredit"
                       Dim newItem = itemLoop
                       newItem.Name = "Vendor Credit"
                       newItem.TableNameEnumValue = qbTableName.VendorCredit
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = True
                       ' Vendor Credit adds the same four children as bill and itemreceipt but
                       ' sets HasDataExts False.
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ChildTables.Add(_linkedTxnRetTable)
                       newItem.ChildTables.Add(_itemLineRetTable)
                       newItem.ChildTables.Add(_itemGroupLineRetTable)
                       newItem.ChildTables.Add(_expenseLineRetTable)
                       newItem.TableNameQB = "VendorCredit"
                       newItem.TableNameDB = "vendorcredit"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "vendortype"
                       Dim newItem = itemLoop
                       newItem.Name = "Vendor Type"
                       newItem.TableNameEnumValue = qbTableName.VendorType
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "VendorType"
                       newItem.TableNameDB = "vendortype"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "arrefundcreditcard"
                       Dim newItem = itemLoop
                       newItem.Name = "AR Refund Credit Card"
                       newItem.TableNameEnumValue = qbTableName.ARRefundCreditCard
                       ' SelectableVersion 5 is shared with buildassembly. The values used in this
                       ' method are 0 to 8, 10 and 12, so 9 and 11 never appear.
                       newItem.SelectableVersion = 5
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "ARRefundCreditCard"
                       newItem.TableNameDB = "arrefundcreditcard"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "componentitemlineret"
                       Dim newItem = itemLoop
                       ' The Name "ComponentItemLine" has no spaces and no Ret, unlike the other
                       ' line tables, so GetTableByName must use this exact text.
                       newItem.Name = "ComponentItemLine"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "buildassembly"
                       Dim newItem = itemLoop
                       newItem.Name = "Build Assembly"
                       newItem.TableNameEnumValue = qbTableName.BuildAssembly
                       newItem.SelectableVersion = 5
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       ' componentitemlineret sets no ParentName, so this ChildTables entry is its
                       ' only link to Build Assembly.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("componentitemlineret"))
                       newItem.TableNameQB = "BuildAssembly"
                       newItem.TableNameDB = "buildassembly"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "pricelevelperitemret"
                       Dim newItem = itemLoop
                       newItem.Name = "Price Level Per Item"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "pricelevel"
                       Dim newItem = itemLoop
                       newItem.Name = "Price Level"
                       newItem.TableNameEnumValue = qbTableName.PriceLevel
                       newItem.SelectableVersion = 4
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       ' pricelevelperitemret has the Name "Price Level Per Item", without Ret,
                       ' and is reached from here by its TableNameDB.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("pricelevelperitemret"))
                       newItem.TableNameQB = "PriceLevel"
                       newItem.TableNameDB = "pricelevel"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "vehicle"
                       Dim newItem = itemLoop
                       ' Vehicle and Vehicle Mileage both use SelectableVersion 6. Only the
                       ' mileage table is a transaction, and only it disallows update.
                       newItem.Name = "Vehicle"
                       newItem.TableNameEnumValue = qbTableName.Vehicle
                       newItem.SelectableVersion = 6
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Vehicle"
                       newItem.TableNameDB = "vehicle"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "vehiclemileage"
                       Dim newItem = itemLoop
                       newItem.Name = "Vehicle Mileage"
                       newItem.TableNameEnumValue = qbTableName.VehicleMileage
                       newItem.SelectableVersion = 6
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "VehicleMileage"
                       newItem.TableNameDB = "vehiclemileage"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "dataextdef"
                       Dim newItem = itemLoop
                       ' The display Name "Custom Field Definitions" and the enum member
                       ' CustomFieldDefinitions do not follow TableNameQB "DataExtDef".
                       ' GetTableByName("DataExtDef") finds nothing, while
                       ' GetTableByTableNameDB("dataextdef") finds this table.
                       newItem.Name = "Custom Field Definitions"
                       newItem.TableNameEnumValue = qbTableName.CustomFieldDefinitions
                       newItem.SelectableVersion = 2
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       ' HasDataExts is True here on a table that disallows insert, update and
                       ' delete.
                       newItem.HasDataExts = True
                       newItem.TableNameQB = "DataExtDef"
                       newItem.TableNameDB = "dataextdef"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "currency"
                       Dim newItem = itemLoop
                       ' Currency is the only table at SelectableVersion 8.
                       newItem.Name = "Currency"
                       newItem.TableNameEnumValue = qbTableName.Currency
                       newItem.SelectableVersion = 8
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Currency"
                       newItem.TableNameDB = "currency"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "company"
                       Dim newItem = itemLoop
                       newItem.Name = "Company"
                       newItem.TableNameEnumValue = qbTableName.Company
                       newItem.SelectableVersion = 1
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Company"
                       newItem.TableNameDB = "company"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "transaction"
                       Dim newItem = itemLoop
                       newItem.Name = "Transaction"
                       newItem.TableNameEnumValue = qbTableName.Transaction
                       newItem.SelectableVersion = 4
                       newItem.IsAggregate = False
                       ' IsTxn is True, yet this Case adds no child tables and sets insert, update
                       ' and delete all False.
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Transaction"
                       newItem.TableNameDB = "transaction"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "defaultunitret"
                       Dim newItem = itemLoop
                       newItem.Name = "Default Unit Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "relatedunitret"
                       Dim newItem = itemLoop
                       newItem.Name = "Related Unit Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "unitofmeasureset"
                       Dim newItem = itemLoop
                       newItem.Name = "Unit Of Measure Set"
                       ' The enum member UnitOfMeasure differs from the Name "Unit Of Measure
                       ' Set", so GetTableByTableNameEnumValue and GetTableByName need different
                       ' spellings for this table.
                       newItem.TableNameEnumValue = qbTableName.UnitOfMeasure
                       newItem.SelectableVersion = 7
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("defaultunitret"))
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("relatedunitret"))
                       newItem.TableNameQB = "UnitOfMeasureSet"
                       newItem.TableNameDB = "unitofmeasureset"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "billingrateperitemret"
                       Dim newItem = itemLoop
                       newItem.Name = "Billing Rate Per Item Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem = Nothing
                   Case "billingrate"
                       Dim newItem = itemLoop
                       newItem.Name = "Billing Rate"
                       newItem.TableNameEnumValue = qbTableName.BillingRate
                       newItem.SelectableVersion = 6
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       ' Billing Rate is not a transaction table but still sets HasLineItems True.
                       ' Its only child is billingrateperitemret, found by name.
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("billingrateperitemret"))
                       newItem.TableNameQB = "BillingRate"
                       newItem.TableNameDB = "billingrate"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "inventorysite"
                       Dim newItem = itemLoop
                       newItem.Name = "Inventory Site"
                       newItem.TableNameEnumValue = qbTableName.InventorySite
                       ' SelectableVersion 10 is used by inventorysite, itemsites and
                       ' transferinventory.
                       newItem.SelectableVersion = 10
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "InventorySite"
                       newItem.TableNameDB = "inventorysite"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = False
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "itemsites"
                       Dim newItem = itemLoop
                       newItem.Name = "Item Sites"
                       newItem.TableNameEnumValue = qbTableName.ItemSites
                       newItem.SelectableVersion = 10
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "ItemSites"
                       newItem.TableNameDB = "itemsites"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "transferinventorylineret"
                       Dim newItem = itemLoop
                       newItem.Name = "Transfer Inventory Line Ret"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.CanSelectChildren = False
                       newItem = Nothing
                   Case "transferinventory"
                       Dim newItem = itemLoop
                       newItem.Name = "Transfer Inventory"
                       newItem.TableNameEnumValue = qbTableName.TransferInventory
                       newItem.SelectableVersion = 10
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = True
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("transferinventorylineret"))
                       newItem.TableNameQB = "TransferInventory"
                       newItem.TableNameDB = "transferinventory"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   Case "transfer"
                       Dim newItem = itemLoop
                       newItem.Name = "Transfer"
                       newItem.TableNameEnumValue = qbTableName.Transfer
                       ' SelectableVersion 12, the highest in this method, is shared by transfer,
                       ' ListMerge and workerscompcode.
                       newItem.SelectableVersion = 12
                       newItem.IsAggregate = False
                       newItem.IsTxn = True
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "Transfer"
                       newItem.TableNameDB = "transfer"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing
                   ' Unlike the other labels for file rows, this one is in mixed case. The
                   ' definitions file must spell the name exactly ListMerge for this Case to
                   ' match.
                   Case "ListMerge"
                       Dim newItem = itemLoop
                       newItem.Name = "ListMerge"
                       newItem.TableNameEnumValue = qbTableName.ListMerge
                       newItem.SelectableVersion = 12
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "ListMerge"
                       newItem.TableNameDB = "ListMerge"
                       newItem.InsertAllows = False
                       newItem.UpdateAllows = False
                       newItem.DeleteAllows = False
                       newItem = Nothing
                   Case "ratehistory"
                       Dim newItem = itemLoop
                       ' The Name is lower-case "ratehistory", the same as TableNameDB, while
                       ' TableNameQB is "RateHistory". No operation flags are set for it.
                       newItem.Name = "ratehistory"
                       newItem.TableNameEnumValue = qbTableName.qbGroup
                       newItem.SelectableVersion = 0
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "RateHistory"
                       newItem.TableNameDB = "ratehistory"
                       newItem = Nothing
                   Case "workerscompcode"
                       Dim newItem = itemLoop
                       newItem.Name = "Workers Comp Code"
                       newItem.TableNameEnumValue = qbTableName.WorkersCompCode
                       newItem.SelectableVersion = 12
                       ' ratehistory is found by name, so its position relative to
                       ' workerscompcode does not matter.
                       newItem.ChildTables.Add(Me.GetTableByTableNameDB("ratehistory"))
                       newItem.IsAggregate = False
                       newItem.IsTxn = False
                       newItem.HasLineItems = False
                       newItem.HasLinkedTxns = False
                       newItem.HasDataExts = False
                       newItem.TableNameQB = "WorkersCompCode"
                       newItem.TableNameDB = "workerscompcode"
                       newItem.InsertAllows = True
                       newItem.UpdateAllows = True
                       newItem.DeleteAllows = True
                       newItem.RefreshAllows = True
                       newItem = Nothing

               End Select


           Next

           'Set the Versions for the objects that support all versions
           For Each itemLoop As QBTable In tableList
               ' This second pass runs after every Case above, so it sees the display Names set
               ' there. It matches on Name, not TableNameDB. A table whose Name is changed above
               ' drops out of this list unless the name is changed here as well. Tables not
               ' listed keep whatever QBOEVersion they already had.
               Select Case itemLoop.Name
                   ' Example: account gets the Name "Account" in the first pass and so gets
                   ' QBOEVersion 2 here. customermsg gets "Customer Message", which is not listed,
                   ' so it keeps its value. The "" label covers any table left with an empty Name.
                   Case "", "Account", "Bill", "Check", "Class", "Credit Card Charge", "Credit Card Credit", "Credit Memo", "Standard Terms", "Employee", "Customer", "Vendor", "Entity", "Invoice", "Items", "Item Service", "Journal Entry", "Payment Method", "Receive Payment", "Sales Receipt", "Time Tracking"
                       ' The value is set through itemLoop directly, and every listed Name gets
                       ' the same 2.
                       itemLoop.QBOEVersion = 2
               End Select

           Next

       Catch ex As Exception
           ' Errors are logged and swallowed here. A throw part way through leaves the remaining
           ' tables without their values, and LoadQBTables still goes on to set tablesLoaded to
           ' True.
           gLog.LogEntry(gError, "You need to set the location for the configuration folder. SetTableValues. " & ex.Message, "SDKDB", False)
           ' Return ends the Sub here. LoadQBTables then carries on from its call to
           ' SetTableValues as if that call had succeeded.
           Return
       End Try

   End Sub

End Class
