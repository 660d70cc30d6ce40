' Holds one transaction record as public string fields, each starting empty, plus the shared name
' of its database table; the class declares no methods.
Imports System.Data.Common
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.OleDb
Imports CDOEmailsToSend
Imports LSEmailNotification

Public Class Transaction

    ''' <summary>
    ''' A Const is implicitly Shared, so the table name is read through the class, not an instance.
    ''' </summary>
    Public Const TableNameDB As String = "transaction"

    ''' <summary>
    ''' Fields start as empty strings, not Nothing, so a new instance reads blank rather than null.
    ''' </summary>
    Public TxnID As String = ""
    Public TxnType As String = ""
    Public TxnLineID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    ''' <summary>
    ''' Amounts and rates are stored as text and must be parsed before any arithmetic.
    ''' </summary>
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public UserData As String = ""

End Class
