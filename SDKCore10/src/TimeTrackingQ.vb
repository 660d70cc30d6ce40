' Holds the fields of one time-tracking record as strings, all set to empty by the constructor.
' The fields cover the entity, customer, service item, site, location, wage item and class it
' refers to, plus its date, duration, billable status and notes. The class has no loading,
' checking or XML methods of its own.
Imports System.Collections.Generic
Public Class TimeTrackingQ
    ''' <summary>
    ''' The constructor does not create this list, so it is Nothing until assigned.
    ''' </summary>
    Public TimeTrackingQList As List(Of TimeTrackingQ)
    Public Const TableNameQB As String = "TimeTrackingQ"
    Public Const TableNameDB As String = "timetrackingq"
    Public TxnID As String
    Public TxnDate As String
    Public EntityRef_ListID As String
    Public EntityRef_FullName As String
    Public CustomerRef_ListID As String
    Public CustomerRef_FullName As String
    Public ItemServiceRef_ListID As String
    Public ItemServiceRef_FullName As String
    Public InventorySiteRef_ListID As String
    Public InventorySiteRef_FullName As String
    Public InventorySiteLocationRef_ListID As String
    Public InventorySiteLocationRef_FullName As String
    Public PayrollItemWageRef_ListID As String
    Public PayrollItemWageRef_FullName As String
    Public ClassRef_ListID As String
    Public ClassRef_FullName As String
    ''' <summary>
    ''' Duration and TxnDate are plain strings; no format is parsed or enforced here.
    ''' </summary>
    Public Duration As String
    Public BillableStatus As String
    Public Notes As String
    Public IsBillableStatus As String
    Sub New()
        TxnID = ""
        TxnDate = ""
        EntityRef_ListID = ""
        EntityRef_FullName = ""
        CustomerRef_ListID = ""
        CustomerRef_FullName = ""
        ItemServiceRef_ListID = ""
        ItemServiceRef_FullName = ""
        InventorySiteRef_ListID = ""
        InventorySiteRef_FullName = ""
        InventorySiteLocationRef_ListID = ""
        InventorySiteLocationRef_FullName = ""
        PayrollItemWageRef_ListID = ""
        PayrollItemWageRef_FullName = ""
        ClassRef_ListID = ""
        ClassRef_FullName = ""
        Duration = ""
        BillableStatus = ""
        Notes = ""
        IsBillableStatus = ""
    End Sub
End Class
