' Holds one account record as string fields, loads it from a database row, checks it and writes
' its values as XML elements for an add or a modify request. SetDataFromDB fills the fields from a
' row, turning nulls into empty strings and choosing the description column by the database type
' in gDatabaseSchema. It also sets the shared gIDKEYUpdating, which the load, check and build
' methods put in their error logs. CheckBeforeSend_AddRq or CheckBeforeSend_ModRq reports missing
' values, and BuildXml_AddRq or BuildXml_ModRq then appends elements to the shared gXmlBuilder,
' where an empty field means the element is not written. Errors in these methods are caught,
' logged through glog and recorded with NewError instead of being thrown.
Imports SDKCore10.Module_SDKCore
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Collections.Generic
Imports System.Data
Imports Enumerations
Public Class Account

    ''' <summary>
    ''' Field names an add request can carry, listed in the same order BuildXml_AddRq writes them.
    ''' Reference fields appear here only in their FullName form, and values that BuildXml_AddRq
    ''' never writes, such as Balance, TotalBalance and Sublevel, are absent.
    ''' </summary>
    Public AccountAddFieldList As List(Of String) = New List(Of String) From {"Name", "IsActive", "ParentRef_FullName", "AccountType", "AccountNumber", "BankNumber", "Desc", "OpenBalance", "OpenBalanceDate", "SalesTaxCodeRef_FullName", "TaxLineID", "CurrencyRef_FullName"}
    Public AccountAddFieldRequiredList As List(Of String) = New List(Of String) From {"Name", "AccountType"}
    ''' <summary>
    ''' Column names of the full record. Every entry except NameWithNumber is read by SetDataFromDB;
    ''' NameWithNumber is only computed by GetNameWithNumber. UserData and Operation are loaded but
    ''' are not in this list.
    ''' </summary>
    Public AccountFieldList As List(Of String) = New List(Of String) From {"ListID", "TimeCreated", "TimeModified", "EditSequence", "Name", "FullName", "NameWithNumber", "IsActive", "ParentRef_ListID", "ParentRef_FullName", "Sublevel", "AccountType", "IsTaxAccount", "SpecialAccountType", "AccountNumber", "BankNumber", "Desc", "Balance", "TotalBalance", "OpenBalance", "OpenBalanceDate", "CashFlowClassification", "SalesTaxCodeRef_ListID", "SalesTaxCodeRef_FullName", "TaxLineID", "TaxLineName", "CurrencyRef_ListID", "CurrencyRef_FullName"}
#Region "Definition"
    ''' <summary>
    ''' Every field starts as an empty string, and each builder test uses &lt;&gt; "", so a field
    ''' left empty is omitted from the request. An empty value therefore cannot be sent to blank out
    ''' a field.
    ''' </summary>
    Public ListID As String = "", TimeCreated As String = "", TimeModified As String = "", EditSequence As String = "", Name As String = "", FullName As String = "", NameWithNumber As String = "", IsActive As String = "", ParentRef_ListID As String = "", ParentRef_FullName As String = "", Sublevel As String = "", AccountType As String = "", IsTaxAccount As String = "", SpecialAccountType As String = "", AccountNumber As String = "", BankNumber As String = "", Desc As String = "", Balance As String = "", TotalBalance As String = "", OpenBalance As String = "", OpenBalanceDate As String = "", CashFlowClassification As String = "", SalesTaxCodeRef_ListID As String = "", SalesTaxCodeRef_FullName As String = "", TaxLineID As String = "", TaxLineName As String = "", CurrencyRef_ListID As String = "", CurrencyRef_FullName As String = "", UserData As String = "", Operation As String = ""
    'This is used to save the children accounts of this account
    Public ChildrenAccountList As New List(Of Account)
#End Region
#Region "Functions"
    ''' <summary>
    ''' Stores the result in NameWithNumber as well as returning it, so call this before
    ''' PrintFieldsValues if the log should show it. For example, AccountNumber "1000" and Name
    ''' "Checking" give "1000 · Checking". With no declared return type, callers receive an Object.
    ''' </summary>
    Public Function GetNameWithNumber()
        'Prefix the name with the account number, if any
        If AccountNumber <> "" Then
            NameWithNumber = AccountNumber & " · " & Name
        Else
            NameWithNumber = Name
        End If
        Return NameWithNumber
    End Function
    Public Sub PrintFieldsValues()
        ' Writes the current state of every field as one info entry, which makes it useful right
        ' after SetDataFromDB to see what a row produced.
        glog.LogEntry(gInfo, "Account fields value: " & "ListID: " & ListID & ". " & "TimeCreated: " & TimeCreated & ". " & "TimeModified: " & TimeModified & ". " & "EditSequence: " & EditSequence & ". " & "Name: " & Name & ". " & "FullName:  " & FullName & ". " & "NameWithNumber: " & NameWithNumber & ". " & "IsActive: " & IsActive & ". " & "ParentRef_ListID: " & ParentRef_ListID & ". " & "ParentRef_FullName: " & ParentRef_FullName & ". " & "Sublevel: " & Sublevel & ". " & "AccountType: " & AccountType & ". " & "IsTaxAccount: " & IsTaxAccount & ". " & "SpecialAccountType: " & SpecialAccountType & ". " & "AccountNumber: " & AccountNumber & ". " & "BankNumber: " & BankNumber & ". " & "Desc: " & Desc & ". " & "Balance: " & Balance & ". " & "TotalBalance: " & TotalBalance & ". " & "OpenBalance: " & OpenBalance & ". " & "OpenBalanceDate: " & OpenBalanceDate & ". " & "CashFlowClassification: " & CashFlowClassification & ". " & "SalesTaxCodeRef_ListID: " & SalesTaxCodeRef_ListID & ". " & "SalesTaxCodeRef_FullName: " & SalesTaxCodeRef_FullName & ". " & "TaxLineID: " & TaxLineID & ". " & "TaxLineName: " & TaxLineName & ". " & "CurrencyRef_ListID: " & CurrencyRef_ListID & ". " & "CurrencyRef_FullName: " & CurrencyRef_FullName & ". " & "Operation: " & Operation, gMyName, False)
    End Sub
    ''' <summary>
    ''' dr is late-bound, so any object indexable by column name works, such as a DataRow or an open
    ''' data reader. Each column must exist in the row; a missing name raises an error that ends the
    ''' load. Non-null values are assigned to string fields, so they are stored in their string
    ''' form.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set immediately after ListID so that an error on any later column is logged against
            ' this record's ListID rather than against whatever record was loaded before.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = dr("ParentRef_ListID")
            If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = dr("ParentRef_FullName")
            If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = dr("Sublevel")
            If IsDBNull(dr("AccountType")) Then AccountType = "" Else AccountType = dr("AccountType")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("BankNumber")) Then BankNumber = "" Else BankNumber = dr("BankNumber")
            ' MySQL and Oracle rows supply the description in a column named Description, while
            ' the other three engines use Desc. For any other DbType, Desc is not assigned and
            ' keeps its current value.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
            End Select
            ' Balance, TotalBalance and OpenBalance are kept as text; BuildXml_AddRq and
            ' BuildXml_ModRq parse OpenBalance back into a Decimal only when it is sent.
            If IsDBNull(dr("Balance")) Then Balance = "" Else Balance = dr("Balance")
            If IsDBNull(dr("TotalBalance")) Then TotalBalance = "" Else TotalBalance = dr("TotalBalance")
            If IsDBNull(dr("OpenBalance")) Then OpenBalance = "" Else OpenBalance = dr("OpenBalance")
            If IsDBNull(dr("OpenBalanceDate")) Then OpenBalanceDate = "" Else OpenBalanceDate = dr("OpenBalanceDate")
            If IsDBNull(dr("CashFlowClassification")) Then CashFlowClassification = "" Else CashFlowClassification = dr("CashFlowClassification")
            If IsDBNull(dr("SpecialAccountType")) Then SpecialAccountType = "" Else SpecialAccountType = dr("SpecialAccountType")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("IsTaxAccount")) Then IsTaxAccount = "" Else IsTaxAccount = dr("IsTaxAccount")
            If IsDBNull(dr("TaxLineID")) Then TaxLineID = "" Else TaxLineID = dr("TaxLineID")
            If IsDBNull(dr("TaxLineName")) Then TaxLineName = "" Else TaxLineName = dr("TaxLineName")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased on load, so "ADD", "Add" and "add" in the column all become "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' A missing column or a value that cannot be converted stops the load at that column.
            ' Fields after it keep their previous values, and no exception reaches the caller, who
            ' must check the error log or NewError records to notice.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Account: " & gIDKEYUpdating, gMyName, False)
            NewError("Account", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string when the record can be added, or else the error text. The only check
    ''' is that Name is non-empty; a Name of " " passes. If the check itself throws, the exception
    ''' message is returned, so any non-empty result means do not send.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ErrorString As String = ""
            'Verify if it misses a mandatory field
            If Name = "" Then ErrorString = ErrorString & "To add an Account record, you need to enter a name."
            Return ErrorString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Account: " & gIDKEYUpdating, gMyName, False)
            NewError("Account", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Both ListID and EditSequence must be non-empty for a modify. When both are missing, the two
    ''' messages are joined directly with no separator between them. BuildXml_ModRq silently omits
    ''' these elements when they are empty, so this check is what reports their absence.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ErrorString As String = ""
            'Verify if it misses a mandatory field
            If ListID = "" Then ErrorString = ErrorString & "To update an Account record, you have to provide a valid ListID."
            If EditSequence = "" Then ErrorString = ErrorString & "To update an Account record, you have to provide a valid EditSequence."
            Return ErrorString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method : CheckBeforeSend_ModRq. Account: " & gIDKEYUpdating, gMyName, False)
            NewError("Account", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    Public Function ValidateFields(_rowFields As List(Of String)) As String
        Try
            Dim ErrorString As String = ""
            Return ErrorString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method : ValidateFields. Account: ", gMyName, False)
            NewError("Account", "ValidateFields", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Appends child elements for an add to the shared gXmlBuilder in a fixed order, and the call
    ''' order decides the element order in the output. Whatever encloses these elements is not
    ''' written here, so the caller must open and close it around this call.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                'AccountAdd and AccountMod
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                'If ParentRef_ListID is given, it has to go em ListID, else if ParentRef_Fullname is given, it goes in FullName, else nothing goes in ParentRef
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If AccountType <> "" Then .CreateElement("AccountType", AccountType)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If BankNumber <> "" Then .CreateElement("BankNumber", BankNumber)
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Decimal.Parse uses the current culture. A value such as "abc" throws, which
                ' jumps to the catch after the earlier elements have already been appended.
                If OpenBalance <> "" Then .CreateElement("OpenBalance", .QBFormatDecimalTotal(Decimal.Parse(OpenBalance)))
                'The misunderstanding that can be cleared is that OpenBalanceDate = "" means that the field will not be sent.
                If OpenBalanceDate <> "" Then
                    ' A non-empty date that the formatter turns into an empty string is dropped
                    ' without an error, so the request goes out without OpenBalanceDate. The
                    ' formatter is called a second time to produce the written value.
                    If .QBFormatDate(OpenBalanceDate) <> "" Then
                        .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))
                    End If
                End If
                'If SalesTaxCodeRef_ListID is given, it has to go em ListID, else if SalesTaxCodeRef_Fullname is given, it goes in FullName, else nothing goes in SalesTaxCodeRef
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If TaxLineID <> "" Then .CreateElement("TaxLineID", TaxLineID)
                'If CurrencyRef is given, it has to go em ListID, else if CurrencyRef_Fullname is given, it goes in FullName, else nothing goes in CurrencyRef
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' An empty string means success; callers tell success from failure only by this value.
            Return ""
        Catch ex As Exception
            ' On failure, any elements appended before the error stay in gXmlBuilder, so the
            ' caller should discard the partly built request instead of sending it.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Account: " & gIDKEYUpdating, gMyName, False)
            NewError("Account", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Writes the same fields in the same order as BuildXml_AddRq, preceded by ListID and
    ''' EditSequence, which identify the record and its version for the modify. Run
    ''' CheckBeforeSend_ModRq first, because this method writes nothing for those two when they are
    ''' empty.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                'If ParentRef_ListID is given, it has to go em ListID, else if ParentRef_Fullname is given, it goes in FullName, else nothing goes in ParentRef
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If AccountType <> "" Then .CreateElement("AccountType", AccountType)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If BankNumber <> "" Then .CreateElement("BankNumber", BankNumber)
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Same parsing rule as the add request: a non-numeric OpenBalance throws here and
                ' leaves the elements written so far in the builder.
                If OpenBalance <> "" Then .CreateElement("OpenBalance", .QBFormatDecimalTotal(Decimal.Parse(OpenBalance)))
                'The misunderstanding that can be cleared is that OpenBalanceDate = "" means that the field will not be sent.
                If OpenBalanceDate <> "" Then
                    ' As in the add request, a date the formatter cannot turn into a non-empty
                    ' string is left out without any error being reported.
                    If .QBFormatDate(OpenBalanceDate) <> "" Then
                        .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))
                    End If
                End If
                'If SalesTaxCodeRef_ListID is given, it has to go em ListID, else if SalesTaxCodeRef_Fullname is given, it goes in FullName, else nothing goes in SalesTaxCodeRef
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If TaxLineID <> "" Then .CreateElement("TaxLineID", TaxLineID)
                'If CurrencyRef is given, it has to go em ListID, else if CurrencyRef_Fullname is given, it goes in FullName, else nothing goes in CurrencyRef
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' An empty string signals success, matching BuildXml_AddRq; any other value is the
            ' exception message from the catch below.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Account: " & gIDKEYUpdating, gMyName, False)
            NewError("Account", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region
End Class
