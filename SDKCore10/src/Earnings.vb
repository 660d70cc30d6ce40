''' <summary>
''' One earnings line of an employee's payroll information (a wage payroll item with its rate or
''' rate percent), kept in the earningsret table under the employee's ListID. Every field is a
''' string, and an empty string means "not set".
''' </summary>
Public Class Earnings

    ''' <summary>
    ''' Every Catch in this class passes TableNameQB to NewError, so errors from any of its methods
    ''' are filed under the same name, "Earnings".
    ''' </summary>
    Public Const TableNameQB As String = "Earnings"
    ''' <summary>
    ''' AccessPopulate writes and deletes earnings rows using the literal "earningsret" rather than
    ''' this constant, so the two names have to be kept in step by hand.
    ''' </summary>
    Public Const TableNameDB As String = "earningsret"

    ''' <summary>
    ''' When both reference fields are empty, CheckBeforeSend_AddRq and CheckBeforeSend_ModRq add a
    ''' message, and the BuildXml methods leave out the PayrollItemWageRef aggregate entirely.
    ''' </summary>
    Public PayrollItemWageRef_ListID As String = ""
    Public PayrollItemWageRef_FullName As String = ""
    ''' <summary>
    ''' Rate and RatePercent stay as text until a BuildXml method parses them with Decimal.Parse, so
    ''' a value that cannot be read is only detected at that point, not when it is assigned.
    ''' </summary>
    Public Rate As String = ""
    Public RatePercent As String = ""
    'Parent class
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means the row had no SeqNum.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late-bound and indexed by column name. If a column is missing, the exception skips
    ''' every later field, and those fields keep their prior values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Columns are read in a fixed order: ListID, FullName, Rate, RatePercent, PARENT_IDKEY,
        ' then SeqNum. That order decides which fields already hold new values when a missing
        ' column throws partway through.
        Try
            If IsDBNull(dr("PayrollItemWageRef_ListID")) Then
                PayrollItemWageRef_ListID = ""
            Else
                PayrollItemWageRef_ListID = dr("PayrollItemWageRef_ListID")
            End If

            If IsDBNull(dr("PayrollItemWageRef_FullName")) Then
                PayrollItemWageRef_FullName = ""
            Else
                PayrollItemWageRef_FullName = dr("PayrollItemWageRef_FullName")
            End If

            If IsDBNull(dr("Rate")) Then
                Rate = ""
            Else
                Rate = dr("Rate")
            End If

            If IsDBNull(dr("RatePercent")) Then
                RatePercent = ""
            Else
                RatePercent = dr("RatePercent")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' SeqNum has its own Try, so a bad SeqNum is logged but never reaches NewError, and
            ' the five fields read before it keep their new values.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' The value goes through CStr and then Integer.Parse. A stored 7 becomes "7"
                    ' and then 7, while "7.5" throws and SeqNum keeps whatever value it had before
                    ' the call.
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Earnings", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            ' The check passes when either identifier is set, matching BuildXml, which writes
            ' ListID or, failing that, FullName. Messages are appended with no separator, so a
            ' caller that runs several checks gets them joined into one string.
            If PayrollItemWageRef_ListID = "" And PayrollItemWageRef_FullName = "" Then
                BeforeSend &= "To add an Earnings record, you need to enter the PayrollItemWageRef ListID or FullName."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Earnings", gMyName, False)
            ' Because ex.Message is appended, a check that throws still leaves BeforeSend
            ' non-empty, the same as a failed check.
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If PayrollItemWageRef_ListID = "" And PayrollItemWageRef_FullName = "" Then
                BeforeSend &= "To update an Earnings record, you need to enter the PayrollItemWageRef ListID or FullName."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Earnings", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("Earnings", "", "", "")
                ' ListID takes precedence. With both set, only ListID is written; with only
                ' FullName set, FullName is written; with neither, the PayrollItemWageRef
                ' aggregate is left out.
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" And PayrollItemWageRef_ListID = "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                ' Rate and RatePercent are a choice: Rate is written when set, RatePercent otherwise.
                If Rate <> "" Then
                    ' Decimal.Parse follows the current culture. "12.50" under a culture that uses
                    ' "." as the decimal separator gives 12.50, which is then handed to
                    ' QBFormatPrice. Text that cannot be parsed throws into the Catch below.
                    .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                Else
                    ' With Rate "" and RatePercent "5", only a RatePercent element is written.
                    ' With both set, RatePercent is dropped.
                    If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                End If
                .EndAggregate("Earnings")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Earnings", gMyName, False)
            NewError(TableNameQB, "BuildXml_AddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same elements in the same order as BuildXml_AddRq, so an edit to one normally
    ''' needs the same edit to the other. Only the log and error labels differ.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("Earnings", "", "", "")
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" And PayrollItemWageRef_ListID = "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                If Rate <> "" Then
                    .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                Else
                    If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                End If
                .EndAggregate("Earnings")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Earnings", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
