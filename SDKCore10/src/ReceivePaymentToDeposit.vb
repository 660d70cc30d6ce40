''' <summary>
''' Holds one transaction line as public string fields, each starting empty: IDs, type, customer and
''' currency references, date, reference number, amounts, exchange rate and user data.
''' </summary>
Public Class ReceivePaymentToDeposit
    Public TxnID As String = ""
    Public TxnLineID As String = ""
    Public TxnType As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public UserData As String = ""
End Class
