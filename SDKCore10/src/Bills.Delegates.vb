' Adds two delegate types to the partial Bills class: one passes a status string, and one passes a
' sent count followed by a total count.
Imports SDKDB10.Reading
Imports SDKDB10.Enumerations
Imports SDKCore10.Enumerations
Imports SDKDB10.Classes
Imports System.Net.Mail
Imports IxlaTra.E_Invoice
Imports IxlaTra.E_Coms_Manager
Imports IxlaTra.Sales_Taxes
Imports SDKDB10.Classes.Contribution
Imports LSEmailNotification.Classes

Partial Public Class Bills

    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)

End Class
