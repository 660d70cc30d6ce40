' Holds one applied-to-transaction record that a parent object loads from a database row,
' validates and writes into the shared XML builder as an add or modify request. The parent calls
' SetDataFromDB to fill the string fields, then a CheckBeforeSend method to collect missing-field
' messages, then the matching BuildXml method. That method appends elements to gXmlBuilder inside
' whatever aggregate the parent already has open. Failures are logged and recorded through
' NewError instead of being thrown back to the caller.
Option Explicit On

Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Public Class AppliedToTxnRet
    'This table also exists in qbPO.QBPurchaseLineRet and qbSop.qbSOPurchaseLineRet
    Public Const TableNameQB As String = "AppliedToTxnRet"
    Public Const TableNameDB As String = "appliedtotxnret"


    ''' <summary>
    ''' setCreditList is written out only by BuildXml_AddRq, as SetCredit children placed after
    ''' PaymentAmount.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    Public setCreditList As New List(Of SetCredit)


    ''' <summary>
    ''' Every value, including dates and amounts, is kept as text. An empty string marks a value as
    ''' absent, and the BuildXml methods use that to leave the element out.
    ''' </summary>
    Public TxnID As String = ""
    Public TxnType As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public BalanceRemaining As String = ""
    Public CreditRemaining As String = ""
    Public CreditRemainingInHomeCurrency As String = ""
    Public RefundAmountInHomeCurrency As String = ""
    Public Amount As String = ""
    Public DiscountAmount As String = ""
    Public DiscountAccountRef_ListID As String = ""
    Public DiscountAccountRef_FullName As String = ""
    Public DiscountClassRef_ListID As String = ""
    Public DiscountClassRef_FullName As String = ""

    'NOT part of the Intuit Object for this field.  Connects one table to a parent table
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number was read. SetDataFromDB sets it from the SeqNum column when that
    ''' column holds a value.
    ''' </summary>
    Public SeqNum As Integer = -1


    'This gets called directly by the parent that owns this object
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is late bound and indexed by column name, so it only needs a string indexer, such as
        ' a DataRow does. Each DBNull becomes an empty string, so later emptiness checks treat it
        ' as absent.
        Try

            If IsDBNull(dr("TxnID")) Then
                Me.TxnID = ""
            Else
                Me.TxnID = CType(dr("TxnID"), String)
            End If
            If IsDBNull(dr("TxnType")) Then
                Me.TxnType = ""
            Else
                Me.TxnType = CType(dr("TxnType"), String)
            End If
            If IsDBNull(dr("TxnDate")) Then
                Me.TxnDate = ""
            Else
                Me.TxnDate = CType(dr("TxnDate"), String)
            End If
            If IsDBNull(dr("RefNumber")) Then
                Me.RefNumber = ""
            Else
                Me.RefNumber = CType(dr("RefNumber"), String)
            End If
            If IsDBNull(dr("BalanceRemaining")) Then
                Me.BalanceRemaining = ""
            Else
                Me.BalanceRemaining = CType(dr("BalanceRemaining"), String)
            End If
            If IsDBNull(dr("CreditRemaining")) Then
                Me.CreditRemaining = ""
            Else
                Me.CreditRemaining = CType(dr("CreditRemaining"), String)
            End If
            If IsDBNull(dr("CreditRemainingInHomeCurrency")) Then
                Me.CreditRemainingInHomeCurrency = ""
            Else
                Me.CreditRemainingInHomeCurrency = CType(dr("CreditRemainingInHomeCurrency"), String)
            End If
            If IsDBNull(dr("RefundAmountInHomeCurrency")) Then
                Me.RefundAmountInHomeCurrency = ""
            Else
                Me.RefundAmountInHomeCurrency = CType(dr("RefundAmountInHomeCurrency"), String)
            End If
            If IsDBNull(dr("Amount")) Then
                Me.Amount = ""
            Else
                Me.Amount = CType(dr("Amount"), String)
            End If
            If IsDBNull(dr("DiscountAmount")) Then
                Me.DiscountAmount = ""
            Else
                Me.DiscountAmount = CType(dr("DiscountAmount"), String)
            End If
            If IsDBNull(dr("DiscountAccountRef_ListID")) Then
                Me.DiscountAccountRef_ListID = ""
            Else
                Me.DiscountAccountRef_ListID = CType(dr("DiscountAccountRef_ListID"), String)
            End If
            If IsDBNull(dr("DiscountAccountRef_FullName")) Then
                Me.DiscountAccountRef_FullName = ""
            Else
                Me.DiscountAccountRef_FullName = CType(dr("DiscountAccountRef_FullName"), String)
            End If
            If IsDBNull(dr("DiscountClassRef_ListID")) Then
                Me.DiscountClassRef_ListID = ""
            Else
                Me.DiscountClassRef_ListID = CType(dr("DiscountClassRef_ListID"), String)
            End If
            If IsDBNull(dr("DiscountClassRef_FullName")) Then
                Me.DiscountClassRef_FullName = ""
            Else
                Me.DiscountClassRef_FullName = CType(dr("DiscountClassRef_FullName"), String)
            End If
            If IsDBNull(dr("PARENT_IDKEY")) Then
                Me.PARENT_IDKEY = ""
            Else
                Me.PARENT_IDKEY = CType(dr("PARENT_IDKEY"), String)
            End If
            ' SeqNum is read in its own Try. A missing column or non-integer text only logs and
            ' leaves SeqNum at its prior value, without stopping the load or calling NewError.
            ' Text "3" parses to 3, and DBNull resets it to -1.
            Try    'I am not sure if this field exists so be careful
                If IsDBNull(dr("SeqNum")) Then
                    Me.SeqNum = -1
                Else
                    Me.SeqNum = Integer.Parse(CType(dr("SeqNum"), String))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Any other failure stops the load midway. Columns read before the failing one are
            ' updated, and later ones keep their previous values.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. AppliedToTxnRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try

    End Sub

    'This gets called directly by the parent that owns this object
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        ' Appends a message to the caller's accumulating string instead of returning a result, and
        ' leaves the string unchanged when TxnID is set. A caught exception's message is appended
        ' too, so the caller sees it alongside the validation messages.
        Try
            'TxnID
            If Me.TxnID = "" Then
                BeforeSend &= "To add an AppliedToTxnRet, you need to enter a TxnID."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. AppliedToTxnRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Same TxnID check as the add version, with wording for an update.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            'TxnID
            If Me.TxnID = "" Then
                BeforeSend &= "To update an AppliedToTxnRet, you need to enter a TxnID."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. AppliedToTxnRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub

    '///This gets called directly by the parent
    Public Sub BuildXml_AddRq()

        Try
            '///////////////////////////////////////////////////////////////////////////
            '   No Aggregate is needed for this appliedtotxnret 
            '////////////////////////////////////////////////////////////////////
            With gXmlBuilder
                ' Writes AppliedToTxnAdd at the builder's current position, so the parent must
                ' open its own aggregate before this call and close it afterward. The element
                ' order is TxnID, PaymentAmount, the SetCredit children, DiscountAmount, then the
                ' two references.
                .OpenAggregateOnly("AppliedToTxnAdd", "", "", "")

                'Mod: 20161017 Do not build without a TxnID
                If Me.TxnID <> "" Then .CreateElement("TxnID", Me.TxnID)

                ' The Amount field is written under the element name PaymentAmount. Decimal.Parse
                ' throws on text that is not a number, which jumps to the catch and skips every
                ' element after this one.
                If Me.Amount <> "" Then .CreateElement("PaymentAmount", .QBFormatDecimalTotal(Decimal.Parse(Me.Amount)))

                'setcredit is a Many table
                For Each creditItem As SetCredit In Me.setCreditList
                   ' Each SetCredit writes itself into the same shared builder, so the children
                   ' land inside AppliedToTxnAdd in list order.
                   creditItem.BuildXml_AddRq()
                Next

                If Me.DiscountAmount <> "" Then .CreateElement("DiscountAmount", .QBFormatDecimalTotal(Decimal.Parse(Me.DiscountAmount)))
                If Me.DiscountAccountRef_ListID <> "" Or Me.DiscountAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DiscountAccountRef", "", "", "")
                    If Me.DiscountAccountRef_ListID <> "" Then .CreateElement("ListID", Me.DiscountAccountRef_ListID)
                    ' ListID takes precedence over FullName. With both set, only ListID is
                    ' written, and FullName is used only when ListID is empty.
                    If Me.DiscountAccountRef_FullName <> "" And Me.DiscountAccountRef_ListID = "" Then .CreateElement("FullName", Me.DiscountAccountRef_FullName)
                    .EndAggregate("DiscountAccountRef")
                End If

                If Me.DiscountClassRef_ListID <> "" Or Me.DiscountClassRef_FullName <> "" Then
                    .OpenAggregateOnly("DiscountClassRef", "", "", "")
                    If Me.DiscountClassRef_ListID <> "" Then .CreateElement("ListID", Me.DiscountClassRef_ListID)
                    ' Same ListID-over-FullName rule as the discount account reference.
                    If Me.DiscountClassRef_FullName <> "" And Me.DiscountClassRef_ListID = "" Then .CreateElement("FullName", Me.DiscountClassRef_FullName)
                    .EndAggregate("DiscountClassRef")
                End If

                .EndAggregate("AppliedToTxnAdd")

            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. AppliedToTxnRet", gMyName, False)
            ' The error is logged and recorded but not rethrown, so control returns normally to
            ' the parent.
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
    '///This gets called directly by the parent
    Public Sub BuildXml_ModRq()

        Try
            '///////////////////////////////////////////////////////////////////////////
            '   No Aggregate is needed for this product 
            '////////////////////////////////////////////////////////////////////
            With gXmlBuilder
                ' Mirrors BuildXml_AddRq with AppliedToTxnMod, but writes no SetCredit children,
                ' so DiscountAmount follows PaymentAmount directly.
                .OpenAggregateOnly("AppliedToTxnMod", "", "", "")

                'Mod: 20161017 Do not build without a TxnID
                If Me.TxnID <> "" Then .CreateElement("TxnID", Me.TxnID)

                ' As in the add builder, non-numeric Amount or DiscountAmount text throws and
                ' skips the remaining elements.
                If Me.Amount <> "" Then .CreateElement("PaymentAmount", .QBFormatDecimalTotal(Decimal.Parse(Me.Amount)))
                If Me.DiscountAmount <> "" Then .CreateElement("DiscountAmount", .QBFormatDecimalTotal(Decimal.Parse(Me.DiscountAmount)))
                If Me.DiscountAccountRef_ListID <> "" Or Me.DiscountAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DiscountAccountRef", "", "", "")
                    If Me.DiscountAccountRef_ListID <> "" Then .CreateElement("ListID", Me.DiscountAccountRef_ListID)
                    If Me.DiscountAccountRef_FullName <> "" And Me.DiscountAccountRef_ListID = "" Then .CreateElement("FullName", Me.DiscountAccountRef_FullName)
                    .EndAggregate("DiscountAccountRef")
                End If

                If Me.DiscountClassRef_ListID <> "" Or Me.DiscountClassRef_FullName <> "" Then
                    .OpenAggregateOnly("DiscountClassRef", "", "", "")
                    If Me.DiscountClassRef_ListID <> "" Then .CreateElement("ListID", Me.DiscountClassRef_ListID)
                    ' Same ListID-over-FullName rule: with ListID set, FullName is not written.
                    If Me.DiscountClassRef_FullName <> "" And Me.DiscountClassRef_ListID = "" Then .CreateElement("FullName", Me.DiscountClassRef_FullName)
                    .EndAggregate("DiscountClassRef")
                End If

                .EndAggregate("AppliedToTxnMod")

            End With
        Catch ex As Exception
            ' As in the add builder, the error is logged and recorded but not rethrown, so the
            ' parent carries on with its own XML.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. AppliedToTxnRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
End Class
