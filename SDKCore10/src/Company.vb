Imports System.Data
Imports System.Xml
Imports Enumerations
Imports SDKDB10
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Holds one company profile read from the query response. It writes that profile into the company
''' table of the configured database by deleting the existing row and inserting a new one. Progress,
''' cancellation and errors are reported through the events below and the shared log.
''' </summary>
Public Class Company

#Region "Local Variables"

    ''' <summary>
    ''' Every field starts as "", and an empty value means the column is left out of the INSERT. An
    ''' element that is empty in the response and one that is missing produce the same row.
    ''' IsSampleCompany and AccountantCopy hold Boolean text, and the other fields hold text as
    ''' read.
    ''' </summary>
    Public IsSampleCompany As String = ""
    ''' <summary>
    ''' Filled from the CompanyName child of each CompanyRet and then passed through FilterField.
    ''' The value handed to gCompanyName is the one taken before that call. Code that reads
    ''' gCompanyName elsewhere therefore sees the unfiltered name, while the database column
    ''' receives the filtered one.
    ''' </summary>
    Public CompanyName As String = ""
    ''' <summary>
    ''' Filled from the LegalCompanyName element and stored exactly as read, with no filtering. It
    ''' can therefore differ in form from CompanyName even when both elements hold the same text.
    ''' </summary>
    Public LegalCompanyName As String = ""
    ''' <summary>
    ''' The Address_ group is filled from the children of the Address element, and only when that
    ''' element exists. Suppose a response has an Address element without Addr3. Address_Addr3 then
    ''' keeps whatever it held before the walk. On a new instance that is "", which keeps the column
    ''' out of the INSERT.
    ''' </summary>
    Public Address_Addr1 As String = ""
    Public Address_Addr2 As String = ""
    Public Address_Addr3 As String = ""
    Public Address_Addr4 As String = ""
    Public Address_Addr5 As String = ""
    Public Address_City As String = ""
    Public Address_State As String = ""
    Public Address_PostalCode As String = ""
    Public Address_Country As String = ""
    ''' <summary>
    ''' Address_Note is the only field in its group that passes through FilterField after it is
    ''' read. The stored note can therefore differ from the response text, while the street lines
    ''' cannot.
    ''' </summary>
    Public Address_Note As String = ""
    ''' <summary>
    ''' The LegalAddress_ group mirrors the Address_ group. It is read from the LegalAddress element
    ''' with the same parent check and the same nine children, and only its note is filtered.
    ''' </summary>
    Public LegalAddress_Addr1 As String = ""
    Public LegalAddress_Addr2 As String = ""
    Public LegalAddress_Addr3 As String = ""
    Public LegalAddress_Addr4 As String = ""
    Public LegalAddress_Addr5 As String = ""
    Public LegalAddress_City As String = ""
    Public LegalAddress_State As String = ""
    Public LegalAddress_PostalCode As String = ""
    Public LegalAddress_Country As String = ""
    Public LegalAddress_Note As String = ""
    ''' <summary>
    ''' The AddressCust_ group is read from the CompanyAddressForCustomer element. The column names
    ''' in the INSERT strings are typed separately from these field names, so a renamed field would
    ''' still be written to the same column.
    ''' </summary>
    Public AddressCust_Addr1 As String = ""
    Public AddressCust_Addr2 As String = ""
    Public AddressCust_Addr3 As String = ""
    Public AddressCust_Addr4 As String = ""
    Public AddressCust_Addr5 As String = ""
    Public AddressCust_City As String = ""
    Public AddressCust_State As String = ""
    Public AddressCust_PostalCode As String = ""
    Public AddressCust_Country As String = ""
    Public AddressCust_Note As String = ""
    ''' <summary>
    ''' The AddressBlockCust_ group holds five lines only, read from CompanyAddressBlockForCustomer.
    ''' The separate AddressBlock element in the response is parsed, but none of its values are kept
    ''' in these fields.
    ''' </summary>
    Public AddressBlockCust_Addr1 As String = ""
    Public AddressBlockCust_Addr2 As String = ""
    Public AddressBlockCust_Addr3 As String = ""
    Public AddressBlockCust_Addr4 As String = ""
    Public AddressBlockCust_Addr5 As String = ""
    ''' <summary>
    ''' Phone, Fax, Email and CompanyWebSite are direct children of CompanyRet. Each is copied as
    ''' read, without a format check, and is written as a string parameter by every provider.
    ''' </summary>
    Public Phone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public CompanyWebSite As String = ""
    ''' <summary>
    ''' The fiscal and tax-year months are kept and sent as text, with no conversion to a number.
    ''' </summary>
    Public FirstMonthFiscalYear As String = ""
    Public FirstMonthIncomeTaxYear As String = ""
    ''' <summary>
    ''' CompanyType, like the tax fields below it, is copied as read and sent to every provider as a
    ''' string.
    ''' </summary>
    Public CompanyType As String = ""
    ''' <summary>
    ''' EIN and SSN are held as plain text and written to their columns exactly as read. No masking
    ''' or format check takes place in this class.
    ''' </summary>
    Public EIN As String = ""
    Public SSN As String = ""
    Public TaxForm As String = ""
    ''' <summary>
    ''' WalkCompanyRet builds this value as one numbered text summary of the Service elements,
    ''' rather than copying it from a single element. Its length therefore grows with the number of
    ''' services listed in the record.
    ''' </summary>
    Public SubscribedServices As String = ""
    ''' <summary>
    ''' Set by whether an AccountantCopy element exists, not by that element's text. Within this
    ''' class it is only ever assigned "True" or "False". The Boolean conversion applied to it by
    ''' the Access, SQL Server and MySQL methods therefore cannot fail on a value set here.
    ''' </summary>
    Public AccountantCopy As String = ""

#End Region

#Region "Constants"

    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' TableNameQB names the request and the error entries. TableNameDB is the table that is
    ''' deleted from and created. The INSERT strings repeat "company" literally, so all of these
    ''' must name the same table.
    ''' </summary>
    Public Const TableNameQB As String = "Company"
    ''' <summary>
    ''' Passed to DeleteRecordFromDB in every provider method and to CreateTable in Populate.
    ''' </summary>
    Public Const TableNameDB As String = "company"
    ''' <summary>
    ''' Passed together with TableNameQB to SendRequestToQB. Nothing else in this class reads it.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Company

#End Region

#Region "Events"

    ''' <summary>
    ''' StatusEvent is raised only from Populate, with four fixed texts in a fixed order. A listener
    ''' can tell how far a run got from the last status it received before a stop.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' RecordEvent is raised once per write with the running count and gtotalRecord. This class
    ''' does not set gtotalRecord.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' CancelEvent covers both a user cancellation and a failed database connection.
    ''' </summary>
    Public Event CancelEvent()

#End Region

#Region "Populate Table"

    ''' <summary>
    ''' Runs one full cycle for the Company table: query, parse, optional table creation, open
    ''' connection, then replace the row. Returns False on cancellation, an empty response, a
    ''' non-"0" status, no connection, or an exception. Returns True once the write has been
    ''' dispatched, even when the provider method logged an insert error. Those methods catch their
    ''' own exceptions and return nothing.
    ''' </summary>
    Public Function Populate() As Boolean
        ' Everything from the first log entry to the final return sits in one Try. RaiseEvent runs
        ' handlers synchronously on this thread, so an exception thrown by a StatusEvent or
        ' CancelEvent handler lands in this Catch. The same goes for failures from the request,
        ' GetAttributes, CreateTable or OpenDatabaseConnection.
        Try
            ' The start of the run is logged at info level and also raised as a status, with the
            ' same text, so the log and the listeners begin at the same point.
            glog.LogEntry(gInfo, "Populating Company Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Company Table.")
            ' Resetting gRecordSent here makes the RecordEvent from the provider method report 1
            ' for this table.
            gRecordSent = 0
            ' Each stage is announced through StatusEvent around the work it names. A listener
            ' sees the stage texts in a fixed order, up to the point where the run stops.
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked before the request, after it, and after parsing. The
            ' database has not been touched at any of these points, so returning leaves the
            ' existing company row as it was.
            If gCancel Then
                ' CancelEvent is raised before the False return, so a listener learns of the stop
                ' even when the caller ignores the returned value.
                RaiseEvent CancelEvent()

                ' False here means nothing was requested, parsed or written during this call.
                Return False
            End If
            ' The call returns nothing. Its outcome is read afterward from the shared gResponse,
            ' and after GetAttributes from gStatusCode and gStatusMessage. Those globals must
            ' still hold this request's results when the checks below read them.
            SendRequestToQB(TableNameQB, EnumTableName)
            ' This status is raised whether or not a response came back, because the
            ' empty-response check runs only after it.
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Second check, made after the request has returned. A response already received is
            ' dropped without being parsed.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response ends the run with gStatusMessage logged as the reason. No
            ' CancelEvent is raised on this path.
            If gResponse = "" Then
                ' The logged reason is gStatusMessage as it stands after the request, prefixed
                ' with the table name so entries from different tables can be told apart.
                glog.LogEntry(gError, "Company: " & gStatusMessage, gMyName, False)
                ' Returning here skips GetAttributes and parsing, so the public fields keep
                ' whatever an earlier run on this same instance left in them.
                Return False
            End If

            ' GetAttributes is given the request name and runs before the status test. gStatusCode
            ' and gStatusMessage are read only after it has run.
            GetAttributes(TableNameQB)
            ' gStatusCode is compared as the text "0". Any other value, numeric or not, takes the
            ' Else branch and nothing is written.
            If gStatusCode = "0" Then
                ' This call runs only on the success branch and before parsing, so a non-"0"
                ' status never reaches it.
                TracePopulateSave(TableNameQB, "")
                ' WalkCompanyQueryRs catches and logs its own errors and does not report failure.
                ' A parse that stops partway still continues to the delete and insert below, using
                ' whatever fields were filled.
                WalkCompanyQueryRs()
                ' This status goes out before the last cancellation check. A listener can
                ' therefore see it followed by CancelEvent, with nothing written.
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()

                    Return False
                End If
                ' The table is recreated before the connection is opened. CreateTable is given the
                ' connection string, not the open connection.
                If gCreateTablesFromScratch Then
                    ' CreateTable receives the database type, two True flags, the table name and
                    ' the connection string. It runs only when gCreateTablesFromScratch is set,
                    ' and before any delete, so the delete inside the provider method then acts on
                    ' the table as it stands after this call.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                End If

                ' This is the only error path that raises CancelEvent. Listeners see a missing
                ' connection as a stop rather than only a log entry.
                If Not (OpenDatabaseConnection()) Then
                    ' The reason is logged before CancelEvent is raised, so the log entry already
                    ' exists when listeners react to the stop.
                    glog.LogEntry(gError, "Error Populating Company Table. NO database connection.", gMyName, False)
                    ' A listener cannot tell this stop apart from a user cancellation by the event
                    ' alone. The log entry above is what distinguishes the two.
                    RaiseEvent CancelEvent()

                    Return False
                End If

                ' SendResponseToDatabase picks the provider method from gDatabaseSchema.DbType.
                ' Neither it nor the provider methods return a result, so the outcome of the write
                ' shows only in gRowsAdded and in the error log.
                SendResponseToDatabase()
            Else
                ' Any status other than "0" lands here and is logged together with gStatusMessage.
                ' The table is not touched and no CancelEvent is raised.
                glog.LogEntry(gError, "Error Populating Company Table. " & gStatusMessage, gMyName, False)
                ' Listeners learn of a bad status only through the log and this False result,
                ' since no event marks it.
                Return False
            End If
            ' This is the only statement in the method that returns True.
            Return True
        Catch ex As Exception
            ' The exception text is logged first. NewError then records it a second time under the
            ' request name with a fixed stage label.
            glog.LogEntry(gError, "Error Populating Company Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Company Table. ", ex.Message, "")

            ' False covers every exception that reaches this Catch. The run may have stopped
            ' before or after CreateTable, but always before the provider write, because that
            ' write catches its own errors.
            Return False
        End Try

    End Function

#End Region

#Region "Trace and Save Methods"

    ''' <summary>
    ''' Azure uses the same path as SQLServer. A DbType not listed here writes nothing and logs
    ''' nothing.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        ' When DbType matches none of the cases, no RecordEvent is raised either, and gRecordSent
        ' stays at the 0 set by Populate.
        Try
            ' The choice depends only on gDatabaseSchema.DbType. Each branch uses its own shared
            ' connection object, oConnAccess, oConnSQL, oConnMySQL or oConnOracle, which must
            ' already be open for the matching type.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    ' The Access path binds parameters by position through OLE DB, so in that
                    ' method the order of the Add calls decides which column gets which value.
                    AccessPopulate()

                Case DatabaseType.SQLServer
                    SQLServerPopulate()

                Case DatabaseType.Azure
                    ' Azure shares the SQL Server method, and with it oConnSQL, SqlClient and the
                    ' same statement text.
                    SQLServerPopulate()

                Case DatabaseType.MySQL
                    MySQLServerPopulate()

                Case DatabaseType.Oracle
                    ' Oracle is the only branch whose statement uses colon placeholders instead of
                    ' @ names.
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Each provider method catches its own errors, so this handler sees only failures
            ' outside them.
            glog.LogEntry(gError, "Error Sending Company Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

#End Region

#Region "Access"

    ''' <summary>
    ''' Replaces the company row through oConnAccess. The connection must already be open, which
    ''' Populate checks before calling.
    ''' </summary>
    Private Sub AccessPopulate()
        ' Declared outside the Try so the Catch can log as much of the statement as had been built
        ' when the failure happened.
        Dim sqlstmt As String = ""
        ' Collects one column name per non-empty field. The first name has no comma, and every
        ' later name starts with one.
        Dim fieldList As String = ""
        ' Collects the matching @ placeholders, appended in the same blocks and in the same order
        ' as fieldList.
        Dim paramList As String = ""

        Try
            ' The existing row is deleted before the new INSERT is even built, so this method
            ' replaces the row rather than updating it. A failure anywhere after this line leaves
            ' the table with no company row until the next populate. That includes a Boolean text
            ' that won't parse, a column the table rejects, or a dropped connection.
            DeleteRecordFromDB(TableNameDB, True)
            ' gRecordSent counts write attempts and is raised before the insert runs. gRowsAdded,
            ' further down, counts only completed inserts. A failed run therefore leaves
            ' gRecordSent at 1 with gRowsAdded unchanged.
            gRecordSent += 1
            ' sqlstmt is cleared again and stays empty while RecordEvent runs. An exception thrown
            ' by a RecordEvent handler is therefore logged with no statement text at all.
            sqlstmt = ""
            ' Handlers run synchronously here, after the delete and before the insert. A listener
            ' that reads the table inside its handler sees no company row yet.
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            fieldList = ""
            paramList = ""
            ' "company" here must match TableNameDB, the table the delete above works on.
            sqlstmt = "INSERT INTO company ( "
            ' A fresh command is built on every call and assigned to the shared commandAccess, so
            ' parameters from an earlier call never carry over into this one.
            commandAccess = New OleDbCommand

            ' The OLE DB provider binds text-command parameters by position and ignores the @
            ' names. Each AddWithValue must therefore run in the same order as its placeholder is
            ' appended to paramList. Moving one block without the others would put values into the
            ' wrong columns without any error.
            With commandAccess
                ' The collection is emptied before the first Add, so its count equals the number
                ' of placeholders that the blocks below append.
                .Parameters.Clear()
                ' Only IsSampleCompany is appended without a leading comma, and every later field
                ' starts with one. The statement is therefore well formed only when
                ' IsSampleCompany is non-empty. If it were empty, both lists would open with
                ' ",CompanyName". WalkCompanyRet assigns IsSampleCompany on every successful walk,
                ' which is what keeps the first entry present.
                If IsSampleCompany <> "" Then
                    ' Convert.ToBoolean on a string accepts only "True" or "False" in any letter
                    ' case, with surrounding white space ignored. Anything else, such as "1" or
                    ' "yes", throws FormatException. That lands in the Catch below after the
                    ' delete has already run, so no row is inserted.
                    .Parameters.AddWithValue("@IsSampleCompany", Convert.ToBoolean(IsSampleCompany))
                    fieldList = fieldList & "IsSampleCompany"
                    paramList = paramList & "@IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    ' CompanyName here holds the filtered value, not the raw text copied to
                    ' gCompanyName. Because binding is positional, moving this Add below the Phone
                    ' block while leaving its list entries in place would store the phone text in
                    ' CompanyName and the name in Phone.
                    .Parameters.AddWithValue("@CompanyName", CompanyName)
                    fieldList = fieldList & ",CompanyName"
                    paramList = paramList & ",@CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    .Parameters.AddWithValue("@LegalCompanyName", LegalCompanyName)
                    fieldList = fieldList & ",LegalCompanyName"
                    paramList = paramList & ",@LegalCompanyName"
                End If
                ' The street lines, city, state, postal code, country and note follow in a fixed
                ' order. An empty field drops out of the parameters and both lists at once, so the
                ' remaining values shift left together and stay aligned.
                If Address_Addr1 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr1", Address_Addr1)
                    fieldList = fieldList & ",Address_Addr1"
                    paramList = paramList & ",@Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr2", Address_Addr2)
                    fieldList = fieldList & ",Address_Addr2"
                    paramList = paramList & ",@Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr3", Address_Addr3)
                    fieldList = fieldList & ",Address_Addr3"
                    paramList = paramList & ",@Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr4", Address_Addr4)
                    fieldList = fieldList & ",Address_Addr4"
                    paramList = paramList & ",@Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr5", Address_Addr5)
                    fieldList = fieldList & ",Address_Addr5"
                    paramList = paramList & ",@Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.AddWithValue("@Address_City", Address_City)
                    fieldList = fieldList & ",Address_City"
                    paramList = paramList & ",@Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.AddWithValue("@Address_State", Address_State)
                    fieldList = fieldList & ",Address_State"
                    paramList = paramList & ",@Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.AddWithValue("@Address_PostalCode", Address_PostalCode)
                    fieldList = fieldList & ",Address_PostalCode"
                    paramList = paramList & ",@Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.AddWithValue("@Address_Country", Address_Country)
                    fieldList = fieldList & ",Address_Country"
                    paramList = paramList & ",@Address_Country"
                End If
                ' The note is stored as FilterField returned it, so the column can differ from the
                ' note text in the response.
                If Address_Note <> "" Then
                    .Parameters.AddWithValue("@Address_Note", Address_Note)
                    fieldList = fieldList & ",Address_Note"
                    paramList = paramList & ",@Address_Note"
                End If
                ' LegalAddress_ fields are bound the same way, with one column and one positional
                ' parameter per non-empty field.
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr1", LegalAddress_Addr1)
                    fieldList = fieldList & ",LegalAddress_Addr1"
                    paramList = paramList & ",@LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr2", LegalAddress_Addr2)
                    fieldList = fieldList & ",LegalAddress_Addr2"
                    paramList = paramList & ",@LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr3", LegalAddress_Addr3)
                    fieldList = fieldList & ",LegalAddress_Addr3"
                    paramList = paramList & ",@LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr4", LegalAddress_Addr4)
                    fieldList = fieldList & ",LegalAddress_Addr4"
                    paramList = paramList & ",@LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr5", LegalAddress_Addr5)
                    fieldList = fieldList & ",LegalAddress_Addr5"
                    paramList = paramList & ",@LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_City", LegalAddress_City)
                    fieldList = fieldList & ",LegalAddress_City"
                    paramList = paramList & ",@LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_State", LegalAddress_State)
                    fieldList = fieldList & ",LegalAddress_State"
                    paramList = paramList & ",@LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_PostalCode", LegalAddress_PostalCode)
                    fieldList = fieldList & ",LegalAddress_PostalCode"
                    paramList = paramList & ",@LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Country", LegalAddress_Country)
                    fieldList = fieldList & ",LegalAddress_Country"
                    paramList = paramList & ",@LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Note", LegalAddress_Note)
                    fieldList = fieldList & ",LegalAddress_Note"
                    paramList = paramList & ",@LegalAddress_Note"
                End If
                ' AddressCust_ values come from CompanyAddressForCustomer in the response. The
                ' column names match the field names rather than the response element names.
                If AddressCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr1", AddressCust_Addr1)
                    fieldList = fieldList & ",AddressCust_Addr1"
                    paramList = paramList & ",@AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr2", AddressCust_Addr2)
                    fieldList = fieldList & ",AddressCust_Addr2"
                    paramList = paramList & ",@AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr3", AddressCust_Addr3)
                    fieldList = fieldList & ",AddressCust_Addr3"
                    paramList = paramList & ",@AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr4", AddressCust_Addr4)
                    fieldList = fieldList & ",AddressCust_Addr4"
                    paramList = paramList & ",@AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr5", AddressCust_Addr5)
                    fieldList = fieldList & ",AddressCust_Addr5"
                    paramList = paramList & ",@AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.AddWithValue("@AddressCust_City", AddressCust_City)
                    fieldList = fieldList & ",AddressCust_City"
                    paramList = paramList & ",@AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.AddWithValue("@AddressCust_State", AddressCust_State)
                    fieldList = fieldList & ",AddressCust_State"
                    paramList = paramList & ",@AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.AddWithValue("@AddressCust_PostalCode", AddressCust_PostalCode)
                    fieldList = fieldList & ",AddressCust_PostalCode"
                    paramList = paramList & ",@AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Country", AddressCust_Country)
                    fieldList = fieldList & ",AddressCust_Country"
                    paramList = paramList & ",@AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Note", AddressCust_Note)
                    fieldList = fieldList & ",AddressCust_Note"
                    paramList = paramList & ",@AddressCust_Note"
                End If
                ' Only five AddressBlockCust_ columns exist. No city, state, postal code, country
                ' or note column belongs to this group.
                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr1", AddressBlockCust_Addr1)
                    fieldList = fieldList & ",AddressBlockCust_Addr1"
                    paramList = paramList & ",@AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr2", AddressBlockCust_Addr2)
                    fieldList = fieldList & ",AddressBlockCust_Addr2"
                    paramList = paramList & ",@AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr3", AddressBlockCust_Addr3)
                    fieldList = fieldList & ",AddressBlockCust_Addr3"
                    paramList = paramList & ",@AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr4", AddressBlockCust_Addr4)
                    fieldList = fieldList & ",AddressBlockCust_Addr4"
                    paramList = paramList & ",@AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr5", AddressBlockCust_Addr5)
                    fieldList = fieldList & ",AddressBlockCust_Addr5"
                    paramList = paramList & ",@AddressBlockCust_Addr5"
                End If
                ' Contact values are passed as String, so OLE DB infers a text parameter type for
                ' them, whatever form the text takes.
                If Phone <> "" Then
                    .Parameters.AddWithValue("@Phone", Phone)
                    fieldList = fieldList & ",Phone"
                    paramList = paramList & ",@Phone"
                End If
                If Fax <> "" Then
                    .Parameters.AddWithValue("@Fax", Fax)
                    fieldList = fieldList & ",Fax"
                    paramList = paramList & ",@Fax"
                End If
                If Email <> "" Then
                    .Parameters.AddWithValue("@Email", Email)
                    fieldList = fieldList & ",Email"
                    paramList = paramList & ",@Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.AddWithValue("@CompanyWebSite", CompanyWebSite)
                    fieldList = fieldList & ",CompanyWebSite"
                    paramList = paramList & ",@CompanyWebSite"
                End If
                ' The month values go in as strings. If the column is not a text type, the
                ' database decides whether the string converts. A refusal throws from
                ' ExecuteNonQuery, and the method ends in the Catch after the delete.
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthFiscalYear", FirstMonthFiscalYear)
                    fieldList = fieldList & ",FirstMonthFiscalYear"
                    paramList = paramList & ",@FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear)
                    fieldList = fieldList & ",FirstMonthIncomeTaxYear"
                    paramList = paramList & ",@FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.AddWithValue("@CompanyType", CompanyType)
                    fieldList = fieldList & ",CompanyType"
                    paramList = paramList & ",@CompanyType"
                End If
                ' EIN is bound as text exactly as read, and SSN below is bound the same way.
                ' Neither is reformatted in this class.
                If EIN <> "" Then
                    .Parameters.AddWithValue("@EIN", EIN)
                    fieldList = fieldList & ",EIN"
                    paramList = paramList & ",@EIN"
                End If
                If SSN <> "" Then
                    .Parameters.AddWithValue("@SSN", SSN)
                    fieldList = fieldList & ",SSN"
                    paramList = paramList & ",@SSN"
                End If
                ' TaxForm is sent as the text read from the response.
                If TaxForm <> "" Then
                    .Parameters.AddWithValue("@TaxForm", TaxForm)
                    fieldList = fieldList & ",TaxForm"
                    paramList = paramList & ",@TaxForm"
                End If
                ' The service summary is sent as one string parameter. Its length grows with the
                ' number of Service elements in the record.
                If SubscribedServices <> "" Then
                    .Parameters.AddWithValue("@SubscribedServices", SubscribedServices)
                    fieldList = fieldList & ",SubscribedServices"
                    paramList = paramList & ",@SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' After a successful walk AccountantCopy is never empty, so this column is
                    ' written on every insert, unlike most fields here.
                    .Parameters.AddWithValue("@AccountantCopy", Convert.ToBoolean(AccountantCopy))
                    fieldList = fieldList & ",AccountantCopy"
                    paramList = paramList & ",@AccountantCopy"
                End If
                ' The two lists grow in step, one entry per non-empty field. For example, with
                ' IsSampleCompany "false", CompanyName "N" and Phone "P" and everything else
                ' empty, the text is "INSERT INTO company ( IsSampleCompany,CompanyName,Phone )
                ' VALUES ( @IsSampleCompany,@CompanyName,@Phone )".
                sqlstmt = sqlstmt & fieldList & " ) VALUES ( " & paramList & " )"
                ' The command uses the shared oConnAccess and does not open or close it. The
                ' connection's lifetime is handled outside this method.
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlstmt
            End With
            ' The insert runs here. Success is taken to mean that ExecuteNonQuery returned without
            ' an exception, and the count it returns is kept in x.
            Dim x = commandAccess.ExecuteNonQuery()
            ' The command is released right after the insert returns and before gRowsAdded
            ' changes.
            commandAccess.Dispose()
            ' gRowsAdded is incremented only when ExecuteNonQuery has returned without throwing.
            gRowsAdded += 1
        Catch ex As Exception
            ' The logged statement holds column names and placeholders but never the values. A
            ' failure before the statement is completed, such as a bad Boolean text, logs only
            ' "INSERT INTO company ( ".
            glog.LogEntry(gError, "Error Populating Access db. " & sqlstmt & " " & ex.Message, gMyName, False)
            ' NewError records the failure under the request name with a stage label, separately
            ' from the log entry above.
            NewError(TableNameQB, "Populating Access", ex.Message, "")
        End Try

    End Sub

#End Region

#Region "Sql Server"

    ''' <summary>
    ''' Same replace-by-delete-then-insert as the Access path, run through oConnSQL. SqlClient binds
    ''' by @ name, so only fieldList and paramList must stay in the same order. The order of the
    ''' parameter collection itself does not matter.
    ''' </summary>
    Private Sub SQLServerPopulate()
        ' Kept outside the Try for the same reason as in the Access method: the Catch logs the
        ' statement as far as it was built.
        Dim sqlstmt As String = ""
        Dim fieldList As String = ""
        Dim paramList As String = ""
        Try
            ' The delete comes first here too, so an insert failure leaves no company row.
            DeleteRecordFromDB(TableNameDB, True)
            ' The attempt is counted and reported before the insert is built, exactly as in the
            ' Access path, so a listener's count can run ahead of gRowsAdded.
            gRecordSent += 1
            sqlstmt = ""
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            fieldList = ""
            paramList = ""
            sqlstmt = "INSERT INTO company ( "
            ' A new SqlCommand is built on every call and held in the shared commandSQL, so
            ' earlier parameters never carry over.
            commandSQL = New SqlClient.SqlCommand
            With commandSQL
                ' Starts the parameter collection empty before the conditional Adds.
                .Parameters.Clear()
                If IsSampleCompany <> "" Then
                    ' Boolean text is converted before binding. Text other than "True" or "False"
                    ' throws, and the insert is skipped.
                    .Parameters.AddWithValue("@IsSampleCompany", Convert.ToBoolean(IsSampleCompany))
                    fieldList = fieldList & "IsSampleCompany"
                    paramList = paramList & "@IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    ' SqlClient's AddWithValue gives a String value an NVarChar parameter sized
                    ' from the value, so every text column receives Unicode text.
                    .Parameters.AddWithValue("@CompanyName", CompanyName)
                    fieldList = fieldList & ",CompanyName"
                    paramList = paramList & ",@CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    .Parameters.AddWithValue("@LegalCompanyName", LegalCompanyName)
                    fieldList = fieldList & ",LegalCompanyName"
                    paramList = paramList & ",@LegalCompanyName"
                End If
                ' Here an empty field drops out of both lists together. Because SqlClient matches
                ' by name, reordering whole blocks would change only the column order in the
                ' statement, not which value goes where.
                If Address_Addr1 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr1", Address_Addr1)
                    fieldList = fieldList & ",Address_Addr1"
                    paramList = paramList & ",@Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr2", Address_Addr2)
                    fieldList = fieldList & ",Address_Addr2"
                    paramList = paramList & ",@Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr3", Address_Addr3)
                    fieldList = fieldList & ",Address_Addr3"
                    paramList = paramList & ",@Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr4", Address_Addr4)
                    fieldList = fieldList & ",Address_Addr4"
                    paramList = paramList & ",@Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr5", Address_Addr5)
                    fieldList = fieldList & ",Address_Addr5"
                    paramList = paramList & ",@Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.AddWithValue("@Address_City", Address_City)
                    fieldList = fieldList & ",Address_City"
                    paramList = paramList & ",@Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.AddWithValue("@Address_State", Address_State)
                    fieldList = fieldList & ",Address_State"
                    paramList = paramList & ",@Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.AddWithValue("@Address_PostalCode", Address_PostalCode)
                    fieldList = fieldList & ",Address_PostalCode"
                    paramList = paramList & ",@Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.AddWithValue("@Address_Country", Address_Country)
                    fieldList = fieldList & ",Address_Country"
                    paramList = paramList & ",@Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.AddWithValue("@Address_Note", Address_Note)
                    fieldList = fieldList & ",Address_Note"
                    paramList = paramList & ",@Address_Note"
                End If
                ' LegalAddress_ columns follow. Apart from the note, none of their values has been
                ' through FilterField.
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr1", LegalAddress_Addr1)
                    fieldList = fieldList & ",LegalAddress_Addr1"
                    paramList = paramList & ",@LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr2", LegalAddress_Addr2)
                    fieldList = fieldList & ",LegalAddress_Addr2"
                    paramList = paramList & ",@LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr3", LegalAddress_Addr3)
                    fieldList = fieldList & ",LegalAddress_Addr3"
                    paramList = paramList & ",@LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr4", LegalAddress_Addr4)
                    fieldList = fieldList & ",LegalAddress_Addr4"
                    paramList = paramList & ",@LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr5", LegalAddress_Addr5)
                    fieldList = fieldList & ",LegalAddress_Addr5"
                    paramList = paramList & ",@LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_City", LegalAddress_City)
                    fieldList = fieldList & ",LegalAddress_City"
                    paramList = paramList & ",@LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_State", LegalAddress_State)
                    fieldList = fieldList & ",LegalAddress_State"
                    paramList = paramList & ",@LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_PostalCode", LegalAddress_PostalCode)
                    fieldList = fieldList & ",LegalAddress_PostalCode"
                    paramList = paramList & ",@LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Country", LegalAddress_Country)
                    fieldList = fieldList & ",LegalAddress_Country"
                    paramList = paramList & ",@LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Note", LegalAddress_Note)
                    fieldList = fieldList & ",LegalAddress_Note"
                    paramList = paramList & ",@LegalAddress_Note"
                End If
                ' AddressCust_ values are independent of the Address_ values. Both sets are
                ' written whenever their fields are non-empty.
                If AddressCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr1", AddressCust_Addr1)
                    fieldList = fieldList & ",AddressCust_Addr1"
                    paramList = paramList & ",@AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr2", AddressCust_Addr2)
                    fieldList = fieldList & ",AddressCust_Addr2"
                    paramList = paramList & ",@AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr3", AddressCust_Addr3)
                    fieldList = fieldList & ",AddressCust_Addr3"
                    paramList = paramList & ",@AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr4", AddressCust_Addr4)
                    fieldList = fieldList & ",AddressCust_Addr4"
                    paramList = paramList & ",@AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr5", AddressCust_Addr5)
                    fieldList = fieldList & ",AddressCust_Addr5"
                    paramList = paramList & ",@AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.AddWithValue("@AddressCust_City", AddressCust_City)
                    fieldList = fieldList & ",AddressCust_City"
                    paramList = paramList & ",@AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.AddWithValue("@AddressCust_State", AddressCust_State)
                    fieldList = fieldList & ",AddressCust_State"
                    paramList = paramList & ",@AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.AddWithValue("@AddressCust_PostalCode", AddressCust_PostalCode)
                    fieldList = fieldList & ",AddressCust_PostalCode"
                    paramList = paramList & ",@AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Country", AddressCust_Country)
                    fieldList = fieldList & ",AddressCust_Country"
                    paramList = paramList & ",@AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Note", AddressCust_Note)
                    fieldList = fieldList & ",AddressCust_Note"
                    paramList = paramList & ",@AddressCust_Note"
                End If

                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr1", AddressBlockCust_Addr1)
                    fieldList = fieldList & ",AddressBlockCust_Addr1"
                    paramList = paramList & ",@AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr2", AddressBlockCust_Addr2)
                    fieldList = fieldList & ",AddressBlockCust_Addr2"
                    paramList = paramList & ",@AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr3", AddressBlockCust_Addr3)
                    fieldList = fieldList & ",AddressBlockCust_Addr3"
                    paramList = paramList & ",@AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr4", AddressBlockCust_Addr4)
                    fieldList = fieldList & ",AddressBlockCust_Addr4"
                    paramList = paramList & ",@AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr5", AddressBlockCust_Addr5)
                    fieldList = fieldList & ",AddressBlockCust_Addr5"
                    paramList = paramList & ",@AddressBlockCust_Addr5"
                End If

                ' From here on the fields were direct children of CompanyRet and are written as
                ' read.
                If Phone <> "" Then
                    .Parameters.AddWithValue("@Phone", Phone)
                    fieldList = fieldList & ",Phone"
                    paramList = paramList & ",@Phone"
                End If
                If Fax <> "" Then
                    .Parameters.AddWithValue("@Fax", Fax)
                    fieldList = fieldList & ",Fax"
                    paramList = paramList & ",@Fax"
                End If
                If Email <> "" Then
                    .Parameters.AddWithValue("@Email", Email)
                    fieldList = fieldList & ",Email"
                    paramList = paramList & ",@Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.AddWithValue("@CompanyWebSite", CompanyWebSite)
                    fieldList = fieldList & ",CompanyWebSite"
                    paramList = paramList & ",@CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthFiscalYear", FirstMonthFiscalYear)
                    fieldList = fieldList & ",FirstMonthFiscalYear"
                    paramList = paramList & ",@FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear)
                    fieldList = fieldList & ",FirstMonthIncomeTaxYear"
                    paramList = paramList & ",@FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.AddWithValue("@CompanyType", CompanyType)
                    fieldList = fieldList & ",CompanyType"
                    paramList = paramList & ",@CompanyType"
                End If
                If EIN <> "" Then
                    ' EIN and SSN are bound as NVarChar text, like the address lines.
                    .Parameters.AddWithValue("@EIN", EIN)
                    fieldList = fieldList & ",EIN"
                    paramList = paramList & ",@EIN"
                End If
                If SSN <> "" Then
                    .Parameters.AddWithValue("@SSN", SSN)
                    fieldList = fieldList & ",SSN"
                    paramList = paramList & ",@SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.AddWithValue("@TaxForm", TaxForm)
                    fieldList = fieldList & ",TaxForm"
                    paramList = paramList & ",@TaxForm"
                End If
                ' The multi-service summary travels as one NVarChar value.
                If SubscribedServices <> "" Then
                    .Parameters.AddWithValue("@SubscribedServices", SubscribedServices)
                    fieldList = fieldList & ",SubscribedServices"
                    paramList = paramList & ",@SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' A Boolean value passed to AddWithValue becomes a bit parameter in SqlClient.
                    ' The column therefore receives 1 or 0 rather than the text.
                    .Parameters.AddWithValue("@AccountantCopy", Convert.ToBoolean(AccountantCopy))
                    fieldList = fieldList & ",AccountantCopy"
                    paramList = paramList & ",@AccountantCopy"
                End If
                ' Same shape as the Access statement, including the rule that the first entry,
                ' IsSampleCompany, has no leading comma.
                sqlstmt = sqlstmt & fieldList & " ) VALUES ( " & paramList & " )"
                ' oConnSQL serves both SQL Server and Azure, since the dispatcher routes both
                ' types to this method.
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlstmt
            End With
            ' As in the Access path, only an exception marks failure here. The affected-row count
            ' goes into x.
            Dim x = commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
            ' gRowsAdded counts only an insert that completed.
            gRowsAdded += 1
        Catch ex As Exception
            ' The log holds the statement as far as it was built, while NewError keeps the
            ' provider stage label for this failure.
            glog.LogEntry(gError, "Error Populating Sql server db. " & sqlstmt & " " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
        End Try

    End Sub

#End Region

#Region "MySql"

    ''' <summary>
    ''' Same delete-then-insert through oConnMySQL, with @ placeholders bound by name.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        ' Declared before the Try so the Catch can log the statement text.
        Dim sqlstmt As String = ""
        Dim fieldList As String = ""
        Dim paramList As String = ""
        Try
            ' Receives the affected-row count returned by ExecuteNonQuery.
            Dim x As Integer
            ' After this delete, any failure in the statement or in the insert leaves the table
            ' without a company row.
            DeleteRecordFromDB(TableNameDB, True)
            ' The attempt is counted before the insert, so gRecordSent is 1 after this call even
            ' if the insert later fails.
            gRecordSent += 1
            sqlstmt = ""
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            fieldList = ""
            paramList = ""
            sqlstmt = "INSERT INTO company ( "
            ' A new MySqlCommand is built on every call and stored in the shared commandMySQL.
            commandMySQL = New MySqlCommand
            With commandMySQL
                .Parameters.Clear()
                If IsSampleCompany <> "" Then
                    ' Text other than "True" or "False" throws here, and the insert never runs.
                    .Parameters.AddWithValue("@IsSampleCompany", Convert.ToBoolean(IsSampleCompany))
                    fieldList = fieldList & "IsSampleCompany"
                    paramList = paramList & "@IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    ' MySqlClient matches the @ names in the parameter collection to the
                    ' placeholders in the text, so the order of the Adds does not decide which
                    ' column receives which value.
                    .Parameters.AddWithValue("@CompanyName", CompanyName)
                    fieldList = fieldList & ",CompanyName"
                    paramList = paramList & ",@CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    .Parameters.AddWithValue("@LegalCompanyName", LegalCompanyName)
                    fieldList = fieldList & ",LegalCompanyName"
                    paramList = paramList & ",@LegalCompanyName"
                End If
                ' The address blocks are appended in the same order as in the Access and SQL
                ' Server methods. For the same fields, the logged statement text is therefore
                ' identical across those three providers.
                If Address_Addr1 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr1", Address_Addr1)
                    fieldList = fieldList & ",Address_Addr1"
                    paramList = paramList & ",@Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr2", Address_Addr2)
                    fieldList = fieldList & ",Address_Addr2"
                    paramList = paramList & ",@Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr3", Address_Addr3)
                    fieldList = fieldList & ",Address_Addr3"
                    paramList = paramList & ",@Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr4", Address_Addr4)
                    fieldList = fieldList & ",Address_Addr4"
                    paramList = paramList & ",@Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.AddWithValue("@Address_Addr5", Address_Addr5)
                    fieldList = fieldList & ",Address_Addr5"
                    paramList = paramList & ",@Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.AddWithValue("@Address_City", Address_City)
                    fieldList = fieldList & ",Address_City"
                    paramList = paramList & ",@Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.AddWithValue("@Address_State", Address_State)
                    fieldList = fieldList & ",Address_State"
                    paramList = paramList & ",@Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.AddWithValue("@Address_PostalCode", Address_PostalCode)
                    fieldList = fieldList & ",Address_PostalCode"
                    paramList = paramList & ",@Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.AddWithValue("@Address_Country", Address_Country)
                    fieldList = fieldList & ",Address_Country"
                    paramList = paramList & ",@Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.AddWithValue("@Address_Note", Address_Note)
                    fieldList = fieldList & ",Address_Note"
                    paramList = paramList & ",@Address_Note"
                End If
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr1", LegalAddress_Addr1)
                    fieldList = fieldList & ",LegalAddress_Addr1"
                    paramList = paramList & ",@LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr2", LegalAddress_Addr2)
                    fieldList = fieldList & ",LegalAddress_Addr2"
                    paramList = paramList & ",@LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr3", LegalAddress_Addr3)
                    fieldList = fieldList & ",LegalAddress_Addr3"
                    paramList = paramList & ",@LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr4", LegalAddress_Addr4)
                    fieldList = fieldList & ",LegalAddress_Addr4"
                    paramList = paramList & ",@LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Addr5", LegalAddress_Addr5)
                    fieldList = fieldList & ",LegalAddress_Addr5"
                    paramList = paramList & ",@LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_City", LegalAddress_City)
                    fieldList = fieldList & ",LegalAddress_City"
                    paramList = paramList & ",@LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_State", LegalAddress_State)
                    fieldList = fieldList & ",LegalAddress_State"
                    paramList = paramList & ",@LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_PostalCode", LegalAddress_PostalCode)
                    fieldList = fieldList & ",LegalAddress_PostalCode"
                    paramList = paramList & ",@LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Country", LegalAddress_Country)
                    fieldList = fieldList & ",LegalAddress_Country"
                    paramList = paramList & ",@LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.AddWithValue("@LegalAddress_Note", LegalAddress_Note)
                    fieldList = fieldList & ",LegalAddress_Note"
                    paramList = paramList & ",@LegalAddress_Note"
                End If
                If AddressCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr1", AddressCust_Addr1)
                    fieldList = fieldList & ",AddressCust_Addr1"
                    paramList = paramList & ",@AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr2", AddressCust_Addr2)
                    fieldList = fieldList & ",AddressCust_Addr2"
                    paramList = paramList & ",@AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr3", AddressCust_Addr3)
                    fieldList = fieldList & ",AddressCust_Addr3"
                    paramList = paramList & ",@AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr4", AddressCust_Addr4)
                    fieldList = fieldList & ",AddressCust_Addr4"
                    paramList = paramList & ",@AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Addr5", AddressCust_Addr5)
                    fieldList = fieldList & ",AddressCust_Addr5"
                    paramList = paramList & ",@AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.AddWithValue("@AddressCust_City", AddressCust_City)
                    fieldList = fieldList & ",AddressCust_City"
                    paramList = paramList & ",@AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.AddWithValue("@AddressCust_State", AddressCust_State)
                    fieldList = fieldList & ",AddressCust_State"
                    paramList = paramList & ",@AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.AddWithValue("@AddressCust_PostalCode", AddressCust_PostalCode)
                    fieldList = fieldList & ",AddressCust_PostalCode"
                    paramList = paramList & ",@AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Country", AddressCust_Country)
                    fieldList = fieldList & ",AddressCust_Country"
                    paramList = paramList & ",@AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.AddWithValue("@AddressCust_Note", AddressCust_Note)
                    fieldList = fieldList & ",AddressCust_Note"
                    paramList = paramList & ",@AddressCust_Note"
                End If

                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr1", AddressBlockCust_Addr1)
                    fieldList = fieldList & ",AddressBlockCust_Addr1"
                    paramList = paramList & ",@AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr2", AddressBlockCust_Addr2)
                    fieldList = fieldList & ",AddressBlockCust_Addr2"
                    paramList = paramList & ",@AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr3", AddressBlockCust_Addr3)
                    fieldList = fieldList & ",AddressBlockCust_Addr3"
                    paramList = paramList & ",@AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr4", AddressBlockCust_Addr4)
                    fieldList = fieldList & ",AddressBlockCust_Addr4"
                    paramList = paramList & ",@AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.AddWithValue("@AddressBlockCust_Addr5", AddressBlockCust_Addr5)
                    fieldList = fieldList & ",AddressBlockCust_Addr5"
                    paramList = paramList & ",@AddressBlockCust_Addr5"
                End If

                ' Contact and tax fields are passed as strings, so any conversion to the column
                ' type happens on the server.
                If Phone <> "" Then
                    .Parameters.AddWithValue("@Phone", Phone)
                    fieldList = fieldList & ",Phone"
                    paramList = paramList & ",@Phone"
                End If
                If Fax <> "" Then
                    .Parameters.AddWithValue("@Fax", Fax)
                    fieldList = fieldList & ",Fax"
                    paramList = paramList & ",@Fax"
                End If
                If Email <> "" Then
                    .Parameters.AddWithValue("@Email", Email)
                    fieldList = fieldList & ",Email"
                    paramList = paramList & ",@Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.AddWithValue("@CompanyWebSite", CompanyWebSite)
                    fieldList = fieldList & ",CompanyWebSite"
                    paramList = paramList & ",@CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthFiscalYear", FirstMonthFiscalYear)
                    fieldList = fieldList & ",FirstMonthFiscalYear"
                    paramList = paramList & ",@FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.AddWithValue("@FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear)
                    fieldList = fieldList & ",FirstMonthIncomeTaxYear"
                    paramList = paramList & ",@FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.AddWithValue("@CompanyType", CompanyType)
                    fieldList = fieldList & ",CompanyType"
                    paramList = paramList & ",@CompanyType"
                End If
                If EIN <> "" Then
                    .Parameters.AddWithValue("@EIN", EIN)
                    fieldList = fieldList & ",EIN"
                    paramList = paramList & ",@EIN"
                End If
                If SSN <> "" Then
                    .Parameters.AddWithValue("@SSN", SSN)
                    fieldList = fieldList & ",SSN"
                    paramList = paramList & ",@SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.AddWithValue("@TaxForm", TaxForm)
                    fieldList = fieldList & ",TaxForm"
                    paramList = paramList & ",@TaxForm"
                End If
                If SubscribedServices <> "" Then
                    .Parameters.AddWithValue("@SubscribedServices", SubscribedServices)
                    fieldList = fieldList & ",SubscribedServices"
                    paramList = paramList & ",@SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' AccountantCopy is converted from text that WalkCompanyRet only sets as
                    ' "True" or "False", so this call does not throw for a value set there.
                    ' IsSampleCompany is different, because it holds whatever text the response
                    ' carried.
                    .Parameters.AddWithValue("@AccountantCopy", Convert.ToBoolean(AccountantCopy))
                    fieldList = fieldList & ",AccountantCopy"
                    paramList = paramList & ",@AccountantCopy"
                End If
                ' This builds the same text as the Access and SQL Server statements for the same
                ' set of non-empty fields.
                sqlstmt = sqlstmt & fieldList & " ) VALUES ( " & paramList & " )"
                ' oConnMySQL must already be open. This method neither opens nor closes it.
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlstmt
            End With
            ' Only an exception marks failure, so a statement that affects no rows still counts as
            ' added.
            x = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
            ' gRowsAdded changes only after ExecuteNonQuery returns.
            gRowsAdded += 1
        Catch ex As Exception
            ' The logged statement shows which columns were included, which helps match a failure
            ' to the fields that were non-empty.
            glog.LogEntry(gError, "Error Populating MySql db. " & sqlstmt & " " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating MySql db", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Oracle"

    ''' <summary>
    ''' Same delete-then-insert through oConnOracle. The SQL uses ":name" placeholders, while the
    ''' parameters are created with the bare names.
    ''' </summary>
    Private Sub OraclePopulate()
        ' Declared before the Try so the Catch can log the statement, which here uses colon
        ' placeholders.
        Dim sqlstmt As String = ""
        Dim fieldList As String = ""
        Dim paramList As String = ""

        Try
            ' Receives the row count, as in the MySQL method.
            Dim x As Integer
            ' The delete comes before the insert for Oracle too. Any failure below leaves the
            ' table without a company row.
            DeleteRecordFromDB(TableNameDB, True)
            gRecordSent += 1
            sqlstmt = ""
            RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
            fieldList = ""
            paramList = ""
            sqlstmt = "INSERT INTO company ( "
            ' A new OracleCommand is built on every call and stored in the shared commandOracle.
            commandOracle = New OracleCommand
            ' ODP.NET binds OracleCommand parameters by position unless BindByName is set, and it
            ' is not set here. As with Access, each Parameters.Add must stay in the same order as
            ' its ":name" in paramList.
            With commandOracle
                ' Starts the parameter collection empty, so its positions line up with the
                ' placeholders appended below.
                .Parameters.Clear()
                If IsSampleCompany <> "" Then
                    ' Oracle receives IsSampleCompany as the raw text read from the response, not
                    ' as a Boolean as the other three providers do. The column gets whatever
                    ' string WalkCompanyRet stored.
                    .Parameters.Add(New OracleParameter("IsSampleCompany", IsSampleCompany))
                    fieldList = fieldList & "IsSampleCompany"
                    paramList = paramList & ":IsSampleCompany"
                End If
                If CompanyName <> "" Then
                    ' An OracleParameter built from a name and a String value takes a text type
                    ' from the value. The name carries no colon, and with positional binding it
                    ' only labels the parameter.
                    .Parameters.Add(New OracleParameter("CompanyName", CompanyName))
                    fieldList = fieldList & ",CompanyName"
                    paramList = paramList & ",:CompanyName"
                End If
                If LegalCompanyName <> "" Then
                    .Parameters.Add(New OracleParameter("LegalCompanyName", LegalCompanyName))
                    fieldList = fieldList & ",LegalCompanyName"
                    paramList = paramList & ",:LegalCompanyName"
                End If
                If Address_Addr1 <> "" Then
                    ' Under positional binding, an empty field removes both its placeholder and
                    ' its parameter, so the pairs that remain stay aligned. For example, with only
                    ' IsSampleCompany, CompanyName and Phone set, the second parameter fills the
                    ' second placeholder, :CompanyName.
                    .Parameters.Add(New OracleParameter("Address_Addr1", Address_Addr1))
                    fieldList = fieldList & ",Address_Addr1"
                    paramList = paramList & ",:Address_Addr1"
                End If
                If Address_Addr2 <> "" Then
                    .Parameters.Add(New OracleParameter("Address_Addr2", Address_Addr2))
                    fieldList = fieldList & ",Address_Addr2"
                    paramList = paramList & ",:Address_Addr2"
                End If
                If Address_Addr3 <> "" Then
                    .Parameters.Add(New OracleParameter("Address_Addr3", Address_Addr3))
                    fieldList = fieldList & ",Address_Addr3"
                    paramList = paramList & ",:Address_Addr3"
                End If
                If Address_Addr4 <> "" Then
                    .Parameters.Add(New OracleParameter("Address_Addr4", Address_Addr4))
                    fieldList = fieldList & ",Address_Addr4"
                    paramList = paramList & ",:Address_Addr4"
                End If
                If Address_Addr5 <> "" Then
                    .Parameters.Add(New OracleParameter("Address_Addr5", Address_Addr5))
                    fieldList = fieldList & ",Address_Addr5"
                    paramList = paramList & ",:Address_Addr5"
                End If
                If Address_City <> "" Then
                    .Parameters.Add(New OracleParameter("Address_City", Address_City))
                    fieldList = fieldList & ",Address_City"
                    paramList = paramList & ",:Address_City"
                End If
                If Address_State <> "" Then
                    .Parameters.Add(New OracleParameter("Address_State", Address_State))
                    fieldList = fieldList & ",Address_State"
                    paramList = paramList & ",:Address_State"
                End If
                If Address_PostalCode <> "" Then
                    .Parameters.Add(New OracleParameter("Address_PostalCode", Address_PostalCode))
                    fieldList = fieldList & ",Address_PostalCode"
                    paramList = paramList & ",:Address_PostalCode"
                End If
                If Address_Country <> "" Then
                    .Parameters.Add(New OracleParameter("Address_Country", Address_Country))
                    fieldList = fieldList & ",Address_Country"
                    paramList = paramList & ",:Address_Country"
                End If
                If Address_Note <> "" Then
                    .Parameters.Add(New OracleParameter("Address_Note", Address_Note))
                    fieldList = fieldList & ",Address_Note"
                    paramList = paramList & ",:Address_Note"
                End If
                If LegalAddress_Addr1 <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Addr1", LegalAddress_Addr1))
                    fieldList = fieldList & ",LegalAddress_Addr1"
                    paramList = paramList & ",:LegalAddress_Addr1"
                End If
                If LegalAddress_Addr2 <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Addr2", LegalAddress_Addr2))
                    fieldList = fieldList & ",LegalAddress_Addr2"
                    paramList = paramList & ",:LegalAddress_Addr2"
                End If
                If LegalAddress_Addr3 <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Addr3", LegalAddress_Addr3))
                    fieldList = fieldList & ",LegalAddress_Addr3"
                    paramList = paramList & ",:LegalAddress_Addr3"
                End If
                If LegalAddress_Addr4 <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Addr4", LegalAddress_Addr4))
                    fieldList = fieldList & ",LegalAddress_Addr4"
                    paramList = paramList & ",:LegalAddress_Addr4"
                End If
                If LegalAddress_Addr5 <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Addr5", LegalAddress_Addr5))
                    fieldList = fieldList & ",LegalAddress_Addr5"
                    paramList = paramList & ",:LegalAddress_Addr5"
                End If
                If LegalAddress_City <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_City", LegalAddress_City))
                    fieldList = fieldList & ",LegalAddress_City"
                    paramList = paramList & ",:LegalAddress_City"
                End If
                If LegalAddress_State <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_State", LegalAddress_State))
                    fieldList = fieldList & ",LegalAddress_State"
                    paramList = paramList & ",:LegalAddress_State"
                End If
                If LegalAddress_PostalCode <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_PostalCode", LegalAddress_PostalCode))
                    fieldList = fieldList & ",LegalAddress_PostalCode"
                    paramList = paramList & ",:LegalAddress_PostalCode"
                End If
                If LegalAddress_Country <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Country", LegalAddress_Country))
                    fieldList = fieldList & ",LegalAddress_Country"
                    paramList = paramList & ",:LegalAddress_Country"
                End If
                If LegalAddress_Note <> "" Then
                    .Parameters.Add(New OracleParameter("LegalAddress_Note", LegalAddress_Note))
                    fieldList = fieldList & ",LegalAddress_Note"
                    paramList = paramList & ",:LegalAddress_Note"
                End If
                If AddressCust_Addr1 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Addr1", AddressCust_Addr1))
                    fieldList = fieldList & ",AddressCust_Addr1"
                    paramList = paramList & ",:AddressCust_Addr1"
                End If
                If AddressCust_Addr2 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Addr2", AddressCust_Addr2))
                    fieldList = fieldList & ",AddressCust_Addr2"
                    paramList = paramList & ",:AddressCust_Addr2"
                End If
                If AddressCust_Addr3 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Addr3", AddressCust_Addr3))
                    fieldList = fieldList & ",AddressCust_Addr3"
                    paramList = paramList & ",:AddressCust_Addr3"
                End If
                If AddressCust_Addr4 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Addr4", AddressCust_Addr4))
                    fieldList = fieldList & ",AddressCust_Addr4"
                    paramList = paramList & ",:AddressCust_Addr4"
                End If
                If AddressCust_Addr5 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Addr5", AddressCust_Addr5))
                    fieldList = fieldList & ",AddressCust_Addr5"
                    paramList = paramList & ",:AddressCust_Addr5"
                End If
                If AddressCust_City <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_City", AddressCust_City))
                    fieldList = fieldList & ",AddressCust_City"
                    paramList = paramList & ",:AddressCust_City"
                End If
                If AddressCust_State <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_State", AddressCust_State))
                    fieldList = fieldList & ",AddressCust_State"
                    paramList = paramList & ",:AddressCust_State"
                End If
                If AddressCust_PostalCode <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_PostalCode", AddressCust_PostalCode))
                    fieldList = fieldList & ",AddressCust_PostalCode"
                    paramList = paramList & ",:AddressCust_PostalCode"
                End If
                If AddressCust_Country <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Country", AddressCust_Country))
                    fieldList = fieldList & ",AddressCust_Country"
                    paramList = paramList & ",:AddressCust_Country"
                End If
                If AddressCust_Note <> "" Then
                    .Parameters.Add(New OracleParameter("AddressCust_Note", AddressCust_Note))
                    fieldList = fieldList & ",AddressCust_Note"
                    paramList = paramList & ",:AddressCust_Note"
                End If

                If AddressBlockCust_Addr1 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressBlockCust_Addr1", AddressBlockCust_Addr1))
                    fieldList = fieldList & ",AddressBlockCust_Addr1"
                    paramList = paramList & ",:AddressBlockCust_Addr1"
                End If
                If AddressBlockCust_Addr2 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressBlockCust_Addr2", AddressBlockCust_Addr2))
                    fieldList = fieldList & ",AddressBlockCust_Addr2"
                    paramList = paramList & ",:AddressBlockCust_Addr2"
                End If
                If AddressBlockCust_Addr3 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressBlockCust_Addr3", AddressBlockCust_Addr3))
                    fieldList = fieldList & ",AddressBlockCust_Addr3"
                    paramList = paramList & ",:AddressBlockCust_Addr3"
                End If
                If AddressBlockCust_Addr4 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressBlockCust_Addr4", AddressBlockCust_Addr4))
                    fieldList = fieldList & ",AddressBlockCust_Addr4"
                    paramList = paramList & ",:AddressBlockCust_Addr4"
                End If
                If AddressBlockCust_Addr5 <> "" Then
                    .Parameters.Add(New OracleParameter("AddressBlockCust_Addr5", AddressBlockCust_Addr5))
                    fieldList = fieldList & ",AddressBlockCust_Addr5"
                    paramList = paramList & ",:AddressBlockCust_Addr5"
                End If

                ' Contact fields follow the address groups in the same order as in the other
                ' providers.
                If Phone <> "" Then
                    .Parameters.Add(New OracleParameter("Phone", Phone))
                    fieldList = fieldList & ",Phone"
                    paramList = paramList & ",:Phone"
                End If
                If Fax <> "" Then
                    .Parameters.Add(New OracleParameter("Fax", Fax))
                    fieldList = fieldList & ",Fax"
                    paramList = paramList & ",:Fax"
                End If
                If Email <> "" Then
                    .Parameters.Add(New OracleParameter("Email", Email))
                    fieldList = fieldList & ",Email"
                    paramList = paramList & ",:Email"
                End If
                If CompanyWebSite <> "" Then
                    .Parameters.Add(New OracleParameter("CompanyWebSite", CompanyWebSite))
                    fieldList = fieldList & ",CompanyWebSite"
                    paramList = paramList & ",:CompanyWebSite"
                End If
                If FirstMonthFiscalYear <> "" Then
                    .Parameters.Add(New OracleParameter("FirstMonthFiscalYear", FirstMonthFiscalYear))
                    fieldList = fieldList & ",FirstMonthFiscalYear"
                    paramList = paramList & ",:FirstMonthFiscalYear"
                End If
                If FirstMonthIncomeTaxYear <> "" Then
                    .Parameters.Add(New OracleParameter("FirstMonthIncomeTaxYear", FirstMonthIncomeTaxYear))
                    fieldList = fieldList & ",FirstMonthIncomeTaxYear"
                    paramList = paramList & ",:FirstMonthIncomeTaxYear"
                End If
                If CompanyType <> "" Then
                    .Parameters.Add(New OracleParameter("CompanyType", CompanyType))
                    fieldList = fieldList & ",CompanyType"
                    paramList = paramList & ",:CompanyType"
                End If
                If EIN <> "" Then
                    .Parameters.Add(New OracleParameter("EIN", EIN))
                    fieldList = fieldList & ",EIN"
                    paramList = paramList & ",:EIN"
                End If
                If SSN <> "" Then
                    .Parameters.Add(New OracleParameter("SSN", SSN))
                    fieldList = fieldList & ",SSN"
                    paramList = paramList & ",:SSN"
                End If
                If TaxForm <> "" Then
                    .Parameters.Add(New OracleParameter("TaxForm", TaxForm))
                    fieldList = fieldList & ",TaxForm"
                    paramList = paramList & ",:TaxForm"
                End If
                If SubscribedServices <> "" Then
                    .Parameters.Add(New OracleParameter("SubscribedServices", SubscribedServices))
                    fieldList = fieldList & ",SubscribedServices"
                    paramList = paramList & ",:SubscribedServices"
                End If
                If AccountantCopy <> "" Then
                    ' AccountantCopy also goes to Oracle as text, so the column holds the literal
                    ' "True" or "False" set by WalkCompanyRet.
                    .Parameters.Add(New OracleParameter("AccountantCopy", AccountantCopy))
                    fieldList = fieldList & ",AccountantCopy"
                    paramList = paramList & ",:AccountantCopy"
                End If
                ' Example: with IsSampleCompany "false" and CompanyName "N" set, the text is
                ' "INSERT INTO company ( IsSampleCompany,CompanyName ) VALUES (
                ' :IsSampleCompany,:CompanyName )".
                sqlstmt = sqlstmt & fieldList & " ) VALUES ( " & paramList & " )"
                ' The table and column names in the text are unquoted, so Oracle resolves them
                ' without regard to case, as upper-case identifiers.
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlstmt
            End With
            ' As elsewhere, the row count goes into x, and only an exception marks failure.
            x = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
            ' gRowsAdded counts only an insert that completed.
            gRowsAdded += 1
        Catch ex As Exception
            ' As in the other providers, the log carries the statement text without values.
            glog.LogEntry(gError, "Error Populating Oracle  db. " & sqlstmt & " " & ex.Message, gMyName, False)
            ' Both Oracle labels contain a double space as written, so a log search must match
            ' that spacing.
            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Query Response"

    ''' <summary>
    ''' Loads gResponse and keeps the first CompanyQueryRs element in gResponseNode. It then walks
    ''' every CompanyRet into this object's fields. Errors are logged and recorded, but never
    ''' returned to the caller.
    ''' </summary>
    Public Sub WalkCompanyQueryRs()
        ' Holds every CompanyRet that the document-wide search finds.
        Dim xCompanyRetList As XmlNodeList
        Dim xCompanyRet As XmlNode
        Dim xList As XmlNodeList
        ' Loop index over the CompanyRet list.
        Dim x As Integer
        Try
            ' A new document is parsed on every call. The only thing kept from it after the call
            ' is gResponseNode.
            Dim response As New XmlDocument
            ' With XmlResolver set to Nothing, LoadXml does not resolve external DTDs or entities
            ' referenced inside the response text.
            response.XmlResolver = Nothing
            ' LoadXml throws on malformed text. The Catch then logs the error, and no field
            ' changes. Populate still goes on to the write with whatever values the fields already
            ' held.
            response.LoadXml(gResponse)
            ' GetElementsByTagName matches by element name at any depth, so a CompanyQueryRs
            ' nested anywhere in the response is found.
            xList = response.GetElementsByTagName("CompanyQueryRs")

            ' When no CompanyQueryRs element is present, nothing is walked and all fields keep
            ' their previous values. The info entry below is still written.
            If xList.Count > 0 Then
                ' gResponseNode is shared state. It is set here and serves as the starting node
                ' for the CompanyRet search below.
                gResponseNode = xList.Item(0)
                ' Convert.ToInt32 throws on a non-numeric gStatusCode, and the Catch below handles
                ' that. When called from Populate the code is always "0" here, so the CompanyRet
                ' records are always walked.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading "//" searches the whole document, not only gResponseNode, so any
                    ' CompanyRet anywhere in gResponse is walked. Every record writes into the
                    ' same fields. With more than one, the last record wins field by field, and
                    ' fields it lacks keep the earlier record's values.
                    xCompanyRetList = gResponseNode.SelectNodes("//CompanyRet")
                    ' Records are walked in document order. With two records, the first sets the
                    ' fields and the second then overwrites every field whose element it contains.
                    For x = 0 To xCompanyRetList.Count - 1
                        xCompanyRet = xCompanyRetList.Item(x)
                        ' WalkCompanyRet catches its own errors, so a failure in one record does
                        ' not stop the loop, and the next CompanyRet is still walked.
                        WalkCompanyRet(xCompanyRet)

                    Next
                End If
            End If

            ' Logged whenever this point is reached, even when no CompanyQueryRs was found or no
            ' record was walked.
            glog.LogEntry(gInfo, "Company Response Parsed.", gMyName, False)
        Catch ex As Exception
            ' Catches failures outside WalkCompanyRet, such as malformed XML or a non-numeric
            ' status code. The message is appended with no space after the period.
            glog.LogEntry(gError, "Error Parsing Company Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCompanyQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies one CompanyRet element into the public fields. A field is assigned only when its
    ''' element exists. An element missing from this response leaves the field holding its previous
    ''' value, which is "" on a new instance. SubscribedServices and AccountantCopy are the
    ''' exceptions, because they are reset on every call.
    ''' </summary>
    Private Sub WalkCompanyRet(ByVal CompanyRet As XmlNode)
        Dim xNode As XmlNode
        Dim xList As XmlNodeList
        ' The three service parts are reset before the service loop and overwritten for each
        ' Service element.
        Dim xSubscribedServicesName As String
        Dim xSubscribedServicesDomain As String
        Dim xSubscribedServicesStatus As String
        ' Numbers the service entries, starting from 1 for the first one appended.
        Dim xCounter As Integer
        Dim x As Integer

        Try
            ' A Nothing record returns at once and leaves every field unchanged.
            If CompanyRet Is Nothing Then
                Return
            End If
            'populate fields
            'IsSampleCompany
            xNode = CompanyRet.SelectSingleNode("./IsSampleCompany")
            ' IsSampleCompany is read with no presence check, so every CompanyRet is expected to
            ' carry it. If it is missing, xNode is Nothing and the resulting exception goes
            ' straight to the Catch. None of the later fields are then read for this record, and
            ' they keep their earlier values.
            IsSampleCompany = xNode.InnerText
            'CompanyName
            If CompanyRet.SelectSingleNode("./CompanyName") IsNot Nothing Then
                ' The element is selected twice, once to test it and once to read it. Both calls
                ' return the first match in document order, so a second CompanyName child would be
                ' ignored.
                xNode = CompanyRet.SelectSingleNode("./CompanyName")
                CompanyName = xNode.InnerText
                ' gCompanyName receives the name as read, before FilterField runs on the field.
                ' The two can differ.
                gCompanyName = CompanyName
            End If
            ' FilterField runs even when the CompanyName element was absent. It then works on
            ' whatever value the field already held.
            CompanyName = FilterField(CompanyName)
            'LegalCompanyName
            If CompanyRet.SelectSingleNode("./LegalCompanyName") IsNot Nothing Then
                ' LegalCompanyName is stored without filtering, unlike CompanyName.
                xNode = CompanyRet.SelectSingleNode("./LegalCompanyName")
                LegalCompanyName = xNode.InnerText
            End If
            'Address
            xNode = CompanyRet.SelectSingleNode("./Address")
            ' Child elements are read only when the parent Address exists. Each child lookup
            ' starts again from CompanyRet with the full path, so xNode can be reassigned freely
            ' inside.
            If xNode IsNot Nothing Then
                'Address_Addr1
                If CompanyRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then
                    ' InnerText joins the text of the element and all of its descendants, so any
                    ' markup nested inside Addr1 would be flattened into the field.
                    xNode = CompanyRet.SelectSingleNode("./Address/Addr1")
                    Address_Addr1 = xNode.InnerText
                End If
                'Address_Addr2
                If CompanyRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/Addr2")
                    Address_Addr2 = xNode.InnerText
                End If
                'Address_Addr3
                If CompanyRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/Addr3")
                    Address_Addr3 = xNode.InnerText
                End If
                'Address_Addr4
                If CompanyRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/Addr4")
                    Address_Addr4 = xNode.InnerText
                End If
                'Address_Addr5
                If CompanyRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/Addr5")
                    Address_Addr5 = xNode.InnerText
                End If
                'Address_City
                If CompanyRet.SelectSingleNode("./Address/City") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/City")
                    Address_City = xNode.InnerText
                End If
                'Address_State
                If CompanyRet.SelectSingleNode("./Address/State") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/State")
                    Address_State = xNode.InnerText
                End If
                'Address_PostalCode
                If CompanyRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/PostalCode")
                    ' The postal code is copied as text. Leading zeros and spacing are kept
                    ' exactly as in the response.
                    Address_PostalCode = xNode.InnerText
                End If
                'Address_Country
                If CompanyRet.SelectSingleNode("./Address/Country") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/Country")
                    Address_Country = xNode.InnerText
                End If
                'Address_Note
                If CompanyRet.SelectSingleNode("./Address/Note") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./Address/Note")
                    Address_Note = xNode.InnerText
                    ' Only the three Note fields and CompanyName go through FilterField. All other
                    ' text is stored exactly as read.
                    Address_Note = FilterField(Address_Note)
                End If
            End If
            'AddressBlock
            xNode = CompanyRet.SelectSingleNode("./AddressBlock")
            ' The address-block lines read inside this block go to local variables and do not
            ' reach any field.
            If xNode IsNot Nothing Then
                Dim AddressBlock_Addr1 As String
                Dim AddressBlock_Addr2 As String
                Dim AddressBlock_Addr3 As String
                Dim AddressBlock_Addr4 As String
                Dim AddressBlock_Addr5 As String
                'AddressBlock_Addr1
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr1") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./AddressBlock/Addr1")
                    AddressBlock_Addr1 = xNode.InnerText
                End If
                'AddressBlock_Addr2
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr2") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./AddressBlock/Addr2")
                    AddressBlock_Addr2 = xNode.InnerText
                End If
                'AddressBlock_Addr3
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr3") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./AddressBlock/Addr3")
                    AddressBlock_Addr3 = xNode.InnerText
                End If
                'AddressBlock_Addr4
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr4") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./AddressBlock/Addr4")
                    AddressBlock_Addr4 = xNode.InnerText
                End If
                'AddressBlock_Addr5
                If CompanyRet.SelectSingleNode("./AddressBlock/Addr5") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./AddressBlock/Addr5")
                    AddressBlock_Addr5 = xNode.InnerText
                End If

            End If
            'LegalAddress
            xNode = CompanyRet.SelectSingleNode("./LegalAddress")
            ' LegalAddress uses the same parent check as Address. Without that element, every
            ' LegalAddress_ field keeps its earlier value.
            If xNode IsNot Nothing Then
                'LegalAddress_Addr1 
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr1") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Addr1")
                    LegalAddress_Addr1 = xNode.InnerText
                End If
                'LegalAddress_Addr2 
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr2") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Addr2")
                    LegalAddress_Addr2 = xNode.InnerText
                End If
                'LegalAddress_Addr3 
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr3") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Addr3")
                    LegalAddress_Addr3 = xNode.InnerText
                End If
                'LegalAddress_Addr4 
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr4") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Addr4")
                    LegalAddress_Addr4 = xNode.InnerText
                End If
                'LegalAddress_Addr5 
                If CompanyRet.SelectSingleNode("./LegalAddress/Addr5") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Addr5")
                    LegalAddress_Addr5 = xNode.InnerText
                End If
                'LegalAddress_City 
                If CompanyRet.SelectSingleNode("./LegalAddress/City") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/City")
                    LegalAddress_City = xNode.InnerText
                End If
                'LegalAddress_State 
                If CompanyRet.SelectSingleNode("./LegalAddress/State") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/State")
                    LegalAddress_State = xNode.InnerText
                End If
                'LegalAddress_PostalCode 
                If CompanyRet.SelectSingleNode("./LegalAddress/PostalCode") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/PostalCode")
                    LegalAddress_PostalCode = xNode.InnerText
                End If
                'LegalAddress_Country 
                If CompanyRet.SelectSingleNode("./LegalAddress/Country") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Country")
                    LegalAddress_Country = xNode.InnerText
                End If
                'LegalAddress_Note 
                If CompanyRet.SelectSingleNode("./LegalAddress/Note") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./LegalAddress/Note")
                    LegalAddress_Note = xNode.InnerText
                    LegalAddress_Note = FilterField(LegalAddress_Note)
                End If
            End If
            'CompanyAddressForCustomer
            xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer")
            ' CompanyAddressForCustomer in the response fills the AddressCust_ fields.
            If xNode IsNot Nothing Then
                'AddressCust_Addr1
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr1") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr1")
                    ' The same path pattern is repeated for each child. A misspelled path silently
                    ' leaves its field at the earlier value instead of raising an error.
                    AddressCust_Addr1 = xNode.InnerText
                End If
                'AddressCust_Addr2
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr2") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr2")
                    AddressCust_Addr2 = xNode.InnerText
                End If
                'AddressCust_Addr3
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr3") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr3")
                    AddressCust_Addr3 = xNode.InnerText
                End If
                'AddressCust_Addr4
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr4") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr4")
                    AddressCust_Addr4 = xNode.InnerText
                End If
                'AddressCust_Addr5
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr5") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Addr5")
                    AddressCust_Addr5 = xNode.InnerText
                End If
                'AddressCust_City
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/City") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/City")
                    AddressCust_City = xNode.InnerText
                End If
                'AddressCust_State
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/State") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/State")
                    AddressCust_State = xNode.InnerText
                End If
                'AddressCust_PostalCode
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/PostalCode") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/PostalCode")
                    AddressCust_PostalCode = xNode.InnerText
                End If
                'AddressCust_Country
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Country") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Country")
                    AddressCust_Country = xNode.InnerText
                End If
                'AddressCust_Note
                If CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Note") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressForCustomer/Note")
                    AddressCust_Note = xNode.InnerText
                    AddressCust_Note = FilterField(AddressCust_Note)
                End If
            End If
            'CompanyAddressBlockForCustomer
            xNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer")
            ' CompanyAddressBlockForCustomer fills the AddressBlockCust_ fields. That block
            ' carries only the five address lines, with no city, state, postal code, country or
            ' note.
            If xNode IsNot Nothing Then
                'AddressBlockCust_Addr1
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr1") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr1")
                    ' AddressBlockCust_ lines are assigned only when their own element exists, so
                    ' a block with three lines leaves lines four and five as they were.
                    AddressBlockCust_Addr1 = xNode.InnerText
                End If
                'AddressBlockCust_Addr2
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr2") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr2")
                    AddressBlockCust_Addr2 = xNode.InnerText
                End If
                'AddressBlockCust_Addr3
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr3") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr3")
                    AddressBlockCust_Addr3 = xNode.InnerText
                End If
                'AddressBlockCust_Addr4
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr4") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr4")
                    AddressBlockCust_Addr4 = xNode.InnerText
                End If
                'AddressBlockCust_Addr5
                If CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr5") IsNot Nothing Then
                    xNode = CompanyRet.SelectSingleNode("./CompanyAddressBlockForCustomer/Addr5")
                    AddressBlockCust_Addr5 = xNode.InnerText
                End If

            End If
            'Phone
            If CompanyRet.SelectSingleNode("./Phone") IsNot Nothing Then
                ' The fields from Phone down to TaxForm are direct children of CompanyRet. Like
                ' the others, each keeps its earlier value when its element is absent.
                xNode = CompanyRet.SelectSingleNode("./Phone")
                Phone = xNode.InnerText
            End If
            'Fax
            If CompanyRet.SelectSingleNode("./Fax") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./Fax")
                Fax = xNode.InnerText
            End If
            'Email
            If CompanyRet.SelectSingleNode("./Email") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./Email")
                Email = xNode.InnerText
            End If
            'CompanyWebSite
            If CompanyRet.SelectSingleNode("./CompanyWebSite") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./CompanyWebSite")
                CompanyWebSite = xNode.InnerText
            End If
            'FirstMonthFiscalYear
            If CompanyRet.SelectSingleNode("./FirstMonthFiscalYear") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./FirstMonthFiscalYear")
                ' The month is copied as text, with no range check here.
                FirstMonthFiscalYear = xNode.InnerText
            End If
            'FirstMonthIncomeTaxYear
            If CompanyRet.SelectSingleNode("./FirstMonthIncomeTaxYear") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./FirstMonthIncomeTaxYear")
                FirstMonthIncomeTaxYear = xNode.InnerText
            End If
            'CompanyType
            If CompanyRet.SelectSingleNode("./CompanyType") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./CompanyType")
                CompanyType = xNode.InnerText
            End If
            'EIN
            If CompanyRet.SelectSingleNode("./EIN") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./EIN")
                EIN = xNode.InnerText
            End If
            'SSN
            If CompanyRet.SelectSingleNode("./SSN") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./SSN")
                SSN = xNode.InnerText
            End If
            'TaxForm
            If CompanyRet.SelectSingleNode("./TaxForm") IsNot Nothing Then
                xNode = CompanyRet.SelectSingleNode("./TaxForm")
                TaxForm = xNode.InnerText
            End If
            'SubscribedServices
            SubscribedServices = ""
            xSubscribedServicesName = ""
            xSubscribedServicesDomain = ""
            xSubscribedServicesStatus = ""
            xCounter = 0
            ' Each Service element under SubscribedServices becomes one numbered entry, in
            ' document order.
            xList = CompanyRet.SelectNodes("./SubscribedServices/Service")
            ' An empty list makes the loop run zero times, so SubscribedServices stays "".
            If (xList IsNot Nothing) Then
                For x = 0 To xList.Count - 1
                    ' Each Service is read relative to its own node, so its Name, Domain and
                    ' ServiceStatus come from that element only.
                    xNode = xList.Item(x)
                    ' Every Service must contain Name, Domain and ServiceStatus. If one is
                    ' missing, the exception ends the walk with only the services before it
                    ' appended, and AccountantCopy is not updated.
                    xSubscribedServicesName = xNode.SelectSingleNode("./Name").InnerText
                    xSubscribedServicesDomain = xNode.SelectSingleNode("./Domain").InnerText
                    xSubscribedServicesStatus = xNode.SelectSingleNode("./ServiceStatus").InnerText
                    ' The counter is raised only after all three parts have been read, so the
                    ' numbering has no gaps among the entries that are appended.
                    xCounter = xCounter + 1
                    ' Each service adds a numbered entry ending in two spaces. Two services give
                    ' "1- Name: N1. Domain: D1. ServiceStatus: S1.  2- Name: N2. Domain: D2.
                    ' ServiceStatus: S2.  ". With no Service elements the value stays "", and the
                    ' column is left out of the INSERT.
                    SubscribedServices = SubscribedServices & xCounter.ToString & "- Name: " & xSubscribedServicesName & ". Domain: " & xSubscribedServicesDomain & ". ServiceStatus: " & xSubscribedServicesStatus & ".  "
                Next
            End If

            'AccountantCopy
            If CompanyRet.SelectSingleNode("./AccountantCopy") IsNot Nothing Then
                ' Only the element's presence is tested, and its text is never read. An
                ' AccountantCopy element holding any text, even empty, sets "True".
                AccountantCopy = "True"
            Else
                AccountantCopy = "False"
            End If
        Catch ex As Exception
            ' Fields assigned before the failing element keep their new values, and the rest keep
            ' their previous ones. The caller still goes on to write whatever is held.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            ' Recorded under the request name with the stage label WalkCompanyRet. The log entry
            ' above carries only the exception message, with no table prefix.
            NewError(TableNameQB, "WalkCompanyRet", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
