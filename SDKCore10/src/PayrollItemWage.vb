''' <summary>
''' Holds one payroll wage item as string fields, fills them from a data row, checks them before an
''' add request, and writes the add-request elements into the shared XML builder. SetDataFromDB
''' should run first, because it fills the fields and sets the global gIDKEYUpdating, which the
''' other methods put into their error logs. Both functions return an empty string when they succeed
''' and message text otherwise. Exceptions are logged and passed to NewError, not rethrown.
''' </summary>
Public Class PayrollItemWage

    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public WageType As String = ""
    Public ExpenseAccountRef_ListID As String = ""
    Public ExpenseAccountRef_FullName As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Filled from the row in lower case, but not validated or written to XML here.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Reads dr late-bound by column name and turns database nulls into "". If a column is missing,
    ''' the exception stops the loading, so earlier fields are set and later ones keep their old
    ''' values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr.Item("ListID")) Then
                ListID = ""
            Else
                ListID = dr.Item("ListID")
            End If
            ' Set straight after ListID so a failure on any later column is logged with this
            ' record's ID. The value stays set for later calls.
            gIDKEYUpdating = ListID

            If IsDBNull(dr.Item("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr.Item("TimeCreated")
            End If

            If IsDBNull(dr.Item("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr.Item("TimeModified")
            End If

            If IsDBNull(dr.Item("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr.Item("EditSequence")
            End If

            If IsDBNull(dr.Item("Name")) Then
                Name = ""
            Else
                Name = dr.Item("Name")
            End If

            If IsDBNull(dr.Item("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr.Item("IsActive")
            End If

            If IsDBNull(dr.Item("WageType")) Then
                WageType = ""
            Else
                WageType = dr.Item("WageType")
            End If

            If IsDBNull(dr.Item("ExpenseAccountRef_ListID")) Then
                ExpenseAccountRef_ListID = ""
            Else
                ExpenseAccountRef_ListID = dr.Item("ExpenseAccountRef_ListID")
            End If

            If IsDBNull(dr.Item("ExpenseAccountRef_FullName")) Then
                ExpenseAccountRef_FullName = ""
            Else
                ExpenseAccountRef_FullName = dr.Item("ExpenseAccountRef_FullName")
            End If

            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If

            If IsDBNull(dr.Item("Operation")) Then
                Operation = ""
            Else
                ' Lower-cased so that, for example, "ADD" and "add" give the same value.
                Operation = LCase(dr.Item("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PayrollItemWage: " & gIDKEYUpdating, gMyName)
            NewError("PayrollItemWage", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Messages are joined with no separator. With both Name and WageType empty, both sentences
    ''' come back run together. An empty result means the record can be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim _errorText As String = ""

            If Name = "" Then
                _errorText = _errorText & "To add a PayrollItemWage record, you need to enter a name."
            End If

            If WageType = "" Then
                _errorText = _errorText & "To add a PayrollItemWage record, you need to enter a WageType. WageType may have one of the following values: Bonus, Commission, HourlyOvertime, HourlyRegular, HourlySick, HourlyVacation, SalaryRegular, SalarySick, SalaryVacation"
            End If

            ' Only fails when both references are empty, because either one is enough.
            If ExpenseAccountRef_ListID = "" And ExpenseAccountRef_FullName = "" Then
                _errorText = _errorText & "To add a PayrollItemWage, you need to enter an ExpenseAccountRef ListID or FullName."
            End If

            Return _errorText
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PayrollItemWage: " & gIDKEYUpdating, gMyName)
            NewError("PayrollItemWage", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text keeps the result non-empty, so the failure is still
            ' reported.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements to gXmlBuilder instead of returning XML. Fields that are empty are left
    ''' out.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Name <> "" Then .CreateElement("Name", Name)

                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If WageType <> "" Then .CreateElement("WageType", WageType)

                ' The aggregate is opened only when there is a reference to put in it, so no empty
                ' ExpenseAccountRef is written.
                If ExpenseAccountRef_ListID <> "" Or ExpenseAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ExpenseAccountRef")

                    If ExpenseAccountRef_ListID <> "" Then .CreateElement("ListID", ExpenseAccountRef_ListID)

                    ' ListID takes priority. When both are set, only ListID is written and
                    ' FullName is dropped.
                    If ExpenseAccountRef_FullName <> "" And ExpenseAccountRef_ListID = "" Then .CreateElement("FullName", ExpenseAccountRef_FullName)

                    .EndAggregate("ExpenseAccountRef")
                End If

            End With

            ' An empty string means success, the same rule as in CheckBeforeSend_AddRq.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PayrollItemWage: " & gIDKEYUpdating, gMyName)
            NewError("PayrollItemWage", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
