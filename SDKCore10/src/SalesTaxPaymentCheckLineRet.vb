' Holds one sales-tax payment check line as string fields, which SetDataFromDB fills from a
' database row and BuildXml_AddRq writes as an add-request aggregate through the shared
' gXmlBuilder. Missing values are empty strings, and -1 for SeqNum, both in the constructor and
' whenever a column is DBNull. Both methods catch their own exceptions and log them through glog
' and NewError, so callers get no exception.
Option Strict Off
Option Explicit On
Public Class SalesTaxPaymentCheckLineRet

    Public Const TableNameQB As String = "SalesTaxPaymentCheckLineRet"
    Public Const TableNameDB As String = "salestaxpaymentchecklineret"

    'Columns
    Public TxnLineID As String              '32
    Public ItemSalesTaxRef_ListID As String '36
    Public ItemSalesTaxRef_FullName As String '160
    Public Amount As String     'decimal
    Public TaxAmount As String     'decimal
    'Foreign Element
    Public PARENT_IDKEY As String '40
    ''' <summary>
    ''' Stays -1 when there is no sequence number, as in the constructor or a DBNull column.
    ''' </summary>
    Public [SeqNum] As Integer '10


    Public Sub New()
        TxnLineID = ""
        ItemSalesTaxRef_ListID = ""
        ItemSalesTaxRef_FullName = ""
        Amount = ""
        TaxAmount = ""
        PARENT_IDKEY = ""
        [SeqNum] = -1
    End Sub

    'Method: SetDataFromDB
    Public Sub SetDataFromDB(ByRef dr As Object)

        ' Columns are read by name in this order, so a missing column throws here and skips every
        ' later assignment, leaving those fields as they were.
        Try

            'TxnLineID
            If IsDBNull(dr("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = CStr(dr("TxnLineID"))
            End If
            'ItemSalesTaxRef_ListID
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = ""
            Else
                ItemSalesTaxRef_ListID = CStr(dr("ItemSalesTaxRef_ListID"))
            End If
            'ItemSalesTaxRef_FullName
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = ""
            Else
                ItemSalesTaxRef_FullName = CStr(dr("ItemSalesTaxRef_FullName"))
            End If
            'Amount
            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = CStr(dr("Amount"))
            End If
            'TaxAmount
            If IsDBNull(dr("TaxAmount")) Then
                TaxAmount = ""
            Else
                TaxAmount = CStr(dr("TaxAmount"))
            End If

            'PARENT_IDKEY
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = CStr(dr("PARENT_IDKEY"))
            End If

            ' SeqNum has its own Try, so text that Integer.Parse rejects logs a separate entry and
            ' keeps the old SeqNum while the fields set above stay set.
            Try
                '[SeqNum] 
                If IsDBNull(dr("SeqNum")) Then
                    [SeqNum] = -1
                Else
                    [SeqNum] = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch Ex As Exception
                glog.LogEntry(gError, Ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch Ex As Exception
            glog.LogEntry(gError, Ex.Message & ". Method: SetDataFromDB. SalesTaxPaymentCheckLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", Ex.Message, "")
        End Try

    End Sub

#Region "To QuickBooks" 'Datasource to QuickBooks

    Public Sub BuildXml_AddRq()

        Try
            With gXmlBuilder
                .OpenAggregateOnly("SalesTaxPaymentCheckLineAdd", "", "", "")

                ' The reference aggregate is written only when at least one of its two fields has
                ' text, so an empty reference adds no element.
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then
                        .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    End If
                    ' ListID wins, so a line with both values sends only ListID.
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")
                End If
                ' Only the item reference and Amount go into the request; TxnLineID, TaxAmount,
                ' PARENT_IDKEY and SeqNum are not written.
                If Amount <> "" Then
                    ' Non-numeric Amount text makes Decimal.Parse throw, which jumps to the Catch
                    ' before EndAggregate.
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If

                .EndAggregate("SalesTaxPaymentCheckLineAdd")
            End With

        Catch Ex As Exception
            glog.LogEntry(gError, Ex.Message & ". Method: BuildXmlAddRq. SalesTaxPaymentCheckLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", Ex.Message, "")
        End Try

    End Sub

#End Region

End Class
