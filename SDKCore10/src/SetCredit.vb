' Holds one credit application as strings (credit transaction ID, applied amount, override flag),
' fills them from a database row and writes them as a SetCredit aggregate through the shared
' gXmlBuilder.
Imports Enumerations

Public Class SetCredit

    Public Const TableNameQB As String = "SetCredit"
    Public Const TableNameDB As String = "setcredit"

    Public CreditTxnID As String = ""
    Public AppliedAmount As String = ""
    Public Override As String = ""

    ''' <summary>
    ''' Read from the database but never written by BuildXml_AddRq.
    ''' </summary>
    Public PARENT_IDKEY As String = ""

    ''' <summary>
    ''' A DBNull column becomes "", and BuildXml_AddRq skips any field that is "".
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("CreditTxnID")) Then
                CreditTxnID = ""
            Else
                CreditTxnID = dr("CreditTxnID")
            End If
            If IsDBNull(dr("AppliedAmount")) Then
                AppliedAmount = ""
            Else
                AppliedAmount = dr("AppliedAmount")
            End If
            If IsDBNull(dr("Override")) Then
                Override = ""
            Else
                Override = dr("Override")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SetCredit", gMyName)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)

        End Try
    End Sub

    Public Sub BuildXml_AddRq()
        Try
            Dim appliedAmountValue As Decimal
            ' Parsing happens before the aggregate is opened, so a non-numeric AppliedAmount
            ' throws before anything is written; "12.50" parses to 12.50D.
            If AppliedAmount <> "" Then appliedAmountValue = Decimal.Parse(AppliedAmount)
            With gXmlBuilder

                ' Must stay paired with the EndAggregate below; every element between them goes
                ' inside SetCredit.
                .OpenAggregateOnly(TableNameQB, "")

                If CreditTxnID <> "" Then _
                    .CreateElement("CreditTxnID", CreditTxnID)
                If AppliedAmount <> "" Then _
                    .CreateElement("AppliedAmount", .QBFormatDecimalTotal(appliedAmountValue))
                If Override <> "" Then _
                    .CreateElement("Override", .QBFormatBoolean(Override))

                .EndAggregate(TableNameQB)

            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SetCredit", gMyName)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message)

        End Try
    End Sub

End Class
