' Holds one journal entry, loaded field by field from a database row, together with its debit and
' credit lines, and turns it into add or modify request XML. SetDataFromDB fills the text fields
' and sets the global gIDKEYUpdating to the TxnID, which the error handlers in every method here
' then report. CheckBeforeSend_ModRq gathers validation messages from the entry and from each
' line. The BuildXml functions append elements to the shared gXmlBuilder in a fixed order, then
' call the matching method on each debit line and then on each credit line. Each method catches
' its own exceptions, logs them and records them through NewError, and the functions also return
' the message.
Option Explicit On
Imports System.Collections.Generic

Public Class JournalEntry
    ''' <summary>
    ''' Both line lists start empty and nothing in this class adds to them. The validation and XML
    ''' methods always walk the debit lines before the credit lines.
    ''' </summary>
    Public journalCreditLineRetList As New List(Of JournalCreditLineRet)
    Public journalDebitLineRetList As New List(Of JournalDebitLineRet)

#Region "Properties"
    ''' <summary>
    ''' Every field is text, with "" meaning absent. SetDataFromDB stores DBNull as "", and the
    ''' builders write no element for an empty field.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' These flags are kept as text and converted by QBFormatBoolean. The add request compares two
    ''' of them against the exact string "False".
    ''' </summary>
    Public IsAdjustment As String = ""
    Public IsHomeCurrencyAdjustment As String = ""
    Public IsAmountsEnteredInHomeCurrency As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public ExternalGUID As String = ""

    Public UserData As String = ""
    Public Operation As String = ""
#End Region

    ''' <summary>
    ''' dr is late-bound and read by column name, with DBNull becoming "". If a column is missing or
    ''' cannot be converted, the exception stops the copying there. Fields before it then hold the
    ''' new row, and fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) = True Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' This is set as soon as TxnID is known, so the Catch blocks in this and the other
            ' methods can name the entry. If reading TxnID itself fails, they report whatever key
            ' was left from before.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) = True Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) = True Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) = True Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("TxnNumber")) = True Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If
            If IsDBNull(dr("TxnDate")) = True Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("RefNumber")) = True Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("Memo")) = True Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If
            If IsDBNull(dr("IsAdjustment")) = True Then
                IsAdjustment = ""
            Else
                IsAdjustment = dr("IsAdjustment")
            End If
            If IsDBNull(dr("IsHomeCurrencyAdjustment")) = True Then
                IsHomeCurrencyAdjustment = ""
            Else
                IsHomeCurrencyAdjustment = dr("IsHomeCurrencyAdjustment")
            End If
            If IsDBNull(dr("IsAmountsEnteredInHomeCurrency")) = True Then
                IsAmountsEnteredInHomeCurrency = ""
            Else
                IsAmountsEnteredInHomeCurrency = dr("IsAmountsEnteredInHomeCurrency")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) = True Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) = True Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If
            If IsDBNull(dr("ExchangeRate")) = True Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If
            If IsDBNull(dr("ExternalGUID")) = True Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) = True Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) = True Then
                Operation = ""
            Else
                ' Operation is the only field normalised, and it is stored in lower case, so a
                ' stored "Update" arrives as "update".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. JournalEntry: " & gIDKEYUpdating, gMyName, False)
            NewError("JournalEntry", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#Region "QB to DB"
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim txt As String = ""

            Return txt

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. JournalEntry: " & gIDKEYUpdating, gMyName, False)
            NewError("JournalEntry", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim txt As String = ""

            ' Both missing-value messages are appended, so a record lacking both fields gets both
            ' sentences in one string. The same txt is then handed to each debit line's and each
            ' credit line's own check. An empty result means no message was added.
            If TxnID = "" Then
                txt &= "To update a JournalEntry record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                txt &= "To update a JournalEntry record, you have to provide a valid EditSequence."
            End If

            For Each jDebitLine As JournalDebitLineRet In journalDebitLineRetList
                jDebitLine.CheckBeforeSend_ModRq(txt)
            Next jDebitLine
            For Each jCreditLine As JournalCreditLineRet In journalCreditLineRetList
                jCreditLine.CheckBeforeSend_ModRq(txt)
            Next jCreditLine

            Return txt

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. JournalEntry: " & gIDKEYUpdating, gMyName, False)
            NewError("JournalEntry", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region


#Region "DB to QB"
    ''' <summary>
    ''' Writes add-request elements into the shared gXmlBuilder instead of returning XML. The string
    ''' result is "" on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim x As XMLBLDR = gXmlBuilder

            If TxnDate <> "" Then
                ' QBFormatDate is called once to test the date and once to write it. A date that
                ' it turns into "" produces no TxnDate element rather than an empty one.
                If x.QBFormatDate(TxnDate) <> "" Then x.CreateElement("TxnDate", x.QBFormatDate(TxnDate))
            End If
            If RefNumber <> "" Then
                x.CreateElement("RefNumber", RefNumber)
            End If
            If IsAdjustment <> "" Then
                x.CreateElement("IsAdjustment", x.QBFormatBoolean(IsAdjustment))
            End If
            ' A home-currency adjustment excludes the currency fields. Any
            ' IsHomeCurrencyAdjustment other than "" or exactly "False" writes only that flag and
            ' skips IsAmountsEnteredInHomeCurrency, CurrencyRef and ExchangeRate. The test is
            ' case-sensitive, so "false" also takes this branch.
            If IsHomeCurrencyAdjustment <> "" And IsHomeCurrencyAdjustment <> "False" Then
                x.CreateElement("IsHomeCurrencyAdjustment", x.QBFormatBoolean(IsHomeCurrencyAdjustment))
            Else
                ' Here the value "False" is left out altogether rather than sent, unlike in the
                ' modify request.
                If IsAmountsEnteredInHomeCurrency <> "" And IsAmountsEnteredInHomeCurrency <> "False" Then
                    x.CreateElement("IsAmountsEnteredInHomeCurrency", x.QBFormatBoolean(IsAmountsEnteredInHomeCurrency))
                End If
                ' ListID wins over FullName. With ListID "L1" and FullName "Euro", only ListID
                ' goes inside CurrencyRef, and FullName is sent only when ListID is empty.
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    x.OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then x.CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then x.CreateElement("FullName", CurrencyRef_FullName)
                    x.EndAggregate("CurrencyRef")
                End If
                If ExchangeRate <> "" Then
                    ' Decimal.Parse uses the current culture. Text it cannot parse throws, and the
                    ' Catch returns that message.
                    x.CreateElement("ExchangeRate", x.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
            End If

            If ExternalGUID <> "" Then
                x.CreateElement("ExternalGUID", ExternalGUID)
            End If


            ' Debit lines are written before any credit line, whatever their order in the source
            ' data. Each line's BuildXml_AddRq is called, but its result is not checked.
            For Each jDebitLine As JournalDebitLineRet In journalDebitLineRetList
                jDebitLine.BuildXml_AddRq()
            Next jDebitLine

            For Each jCreditLine As JournalCreditLineRet In journalCreditLineRetList
                jCreditLine.BuildXml_AddRq()
            Next jCreditLine

            ' This only clears the local reference, so gXmlBuilder itself still holds what was
            ' written.
            x = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. JournalEntry: " & gIDKEYUpdating, gMyName, False)
            NewError("JournalEntry", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Unlike the add request, this writes IsAmountsEnteredInHomeCurrency whenever it is
    ''' non-empty, including "False". It has no home-currency branch and never sends ExternalGUID.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim x As XMLBLDR = gXmlBuilder

            ' TxnID and EditSequence are written first and are skipped when empty. In that case
            ' this method still builds a request without them, and only CheckBeforeSend_ModRq
            ' reports the gap.
            If TxnID <> "" Then
                x.CreateElement("TxnID", TxnID)
            End If
            If EditSequence <> "" Then
                x.CreateElement("EditSequence", EditSequence)
            End If
            If TxnDate <> "" Then
                If x.QBFormatDate(TxnDate) <> "" Then x.CreateElement("TxnDate", x.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then
                x.CreateElement("RefNumber", RefNumber)
            End If

            If IsAdjustment <> "" Then
                x.CreateElement("IsAdjustment", x.QBFormatBoolean(IsAdjustment))
            End If
            If IsAmountsEnteredInHomeCurrency <> "" Then
                x.CreateElement("IsAmountsEnteredInHomeCurrency", x.QBFormatBoolean(IsAmountsEnteredInHomeCurrency))
            End If

            ' The same rule as the add request applies: ListID is preferred, and FullName is sent
            ' only when there is no ListID.
            If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                x.OpenAggregateOnly("CurrencyRef", "", "", "")
                If CurrencyRef_ListID <> "" Then x.CreateElement("ListID", CurrencyRef_ListID)
                If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then x.CreateElement("FullName", CurrencyRef_FullName)
                x.EndAggregate("CurrencyRef")
            End If

            If ExchangeRate <> "" Then
                x.CreateElement("ExchangeRate", x.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If

            ' As in the add request, debit lines precede credit lines, and each line's
            ' BuildXml_ModRq result is ignored.
            For Each jDebitLine As JournalDebitLineRet In journalDebitLineRetList
                jDebitLine.BuildXml_ModRq()
            Next jDebitLine

            For Each jCreditLine As JournalCreditLineRet In journalCreditLineRetList
                jCreditLine.BuildXml_ModRq()
            Next jCreditLine

            x = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlModRq. JournalEntry: " & gIDKEYUpdating, gMyName, False)
            NewError("JournalEntry", "BuildXmlModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

#End Region

End Class
