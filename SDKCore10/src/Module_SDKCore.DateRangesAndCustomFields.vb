' Closes whichever database connection the current schema uses, converts date text received from
' QB into the local date-time text form, expands a report date macro into a from/to pair relative
' to the current clock, and copies DataExt custom-field values into fifteen numbered output
' strings. The members share module-level state: gDatabaseSchema, the connection objects and
' gConnectionOpen for closing; glog and gMyName for logging; gDataExtDef and gPrintCustomFieldName
' for custom fields. Results come back as return values or ByRef strings. Failures are caught and
' logged rather than thrown, so callers may see unchanged or partly filled outputs.
Imports Enumerations
Imports IxlaTra
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Partial Module Module_SDKCore
    'Used to write to the log file
    'contains the name of the module + namespace.method() while logging for easy to troubleshoot code
    'Used to pass errors that need to be written to Errors table in LSSync database
    'Object containing Task to be processed.


#Region "STRINGS"
#End Region
    'Fire when closing the tool/engine
    Public Sub CloseDatabaseConnectionModule()
        ' Errors from Close are caught below, so gConnectionOpen is cleared only when the close
        ' succeeds. A DbType outside these five cases closes nothing but still clears the flag.
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    oConnAccess.Close()
                Case DatabaseType.Azure
                    oConnSQL.Close()
                ' SQL Server and Azure share the single SqlConnection.
                Case DatabaseType.SQLServer
                    oConnSQL.Close()
                Case DatabaseType.MySQL
                    oConnMySQL.Close()
                Case DatabaseType.Oracle
                    oConnOracle.Close()
            End Select
            gConnectionOpen = False

        Catch ex As Exception
            ' The failure goes both to the log and, through NewError under the current task's
            ' name, to the error records, and gConnectionOpen keeps its previous value.
            glog.LogEntry(gError, ex.Message + ". Method: CloseDatabaseConnection", gMyName, False)
            NewError(gTask.Name, "Method: CloseDatabaseConnection", ex.Message, "")
        End Try
    End Sub
    '' <Summary> Changed QBTime Format from Date Time Format Qb to Date Time Format DB
    Public Function DateTimeFromQBToDB(_dateFromQb As String) As String
        Try
            Dim lngYear As Integer = 0
            Dim lngMonth As Integer = 0
            Dim lngDay As Integer = 0
            Dim lngHour As Integer = 0
            Dim lngMinute As Integer = 0
            Dim lngSecond As Integer = 0
            Dim TmpString As String = ""

            ' The input is read by fixed character positions: year at 1-4, month 6-7, day 9-10,
            ' hour 12-13, minute 15-16 and second 18-19. It must therefore follow a yyyy-MM-dd
            ' layout, with an optional time part after one separator character, and anything
            ' longer than ten characters is treated as carrying a time. Each substring converts
            ' implicitly to Integer, so month text 05 becomes 5.
            If Len(_dateFromQb) > 10 Then 'Date time format
                lngYear = Left(_dateFromQb, 4)
                lngMonth = Mid(_dateFromQb, 6, 2)
                lngDay = Mid(_dateFromQb, 9, 2)
                lngHour = Mid(_dateFromQb, 12, 2)
                lngMinute = Mid(_dateFromQb, 15, 2)
                lngSecond = Mid(_dateFromQb, 18, 2)
                ' The date and time are joined with a space and reparsed by CDate, and ToString
                ' then renders them in the current culture's format, so the output layout depends
                ' on the machine's regional settings rather than on the input layout.
                TmpString = CDate(DateSerial(lngYear, lngMonth, lngDay) & " " & TimeSerial(lngHour, lngMinute, lngSecond)).ToString
                Return TmpString

            Else
                lngYear = Left(_dateFromQb, 4)
                lngMonth = Mid(_dateFromQb, 6, 2)
                lngDay = Mid(_dateFromQb, 9, 2)
                ' Date-only input yields a midnight date, rendered by ToString in the current
                ' culture.
                TmpString = (DateSerial(lngYear, lngMonth, lngDay)).ToString
                Return TmpString
            End If

        Catch ex As Exception
            ' Any conversion or range error, such as non-numeric text or a month of 13, returns
            ' this fixed minimum-date string instead of throwing, so callers must treat it as the
            ' failure value.
            Return "0001-01-01 00:00:00"
        End Try
    End Function
    Public Sub FromDataMacroToDateRange(_ReportDateMacro As qbReportDateMacro, ByRef _FromReportDate As String, ByRef _ToReportDate As String)
        Try
            Dim lngMonth As Integer = 0
            Dim lngDay As Integer = 0
            Dim lngYear As Integer = 0
            Dim lngQuarter As Integer = 0

            ' Today's month, day and year are captured once. The branches combine them with
            ' DateAdd and DateSerial, passing intermediate results through ToString and
            ' DateTime.Parse, which round-trip under the current culture.
            lngMonth = Month(Date.Now)
            lngDay = Microsoft.VisualBasic.DateAndTime.Day(Date.Now)
            lngYear = Microsoft.VisualBasic.DateAndTime.Year(Date.Now)

            ' Starts derived by DateAdd from Date.Now keep the current time of day, while starts
            ' built with DateSerial begin at midnight. Ranges that end at Date.Now also carry the
            ' current time.
            Select Case _ReportDateMacro
                Case qbReportDateMacro.Custom
                    _FromReportDate = "2000-01-01"
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.All
                    ' All returns without assigning either output, so callers receive whatever
                    ' strings they passed in.
                    Exit Sub
                Case qbReportDateMacro.LastMonth
                    ' Subtracting lngDay-1 days moves to the first of the current month, and one
                    ' month back from there gives the first of last month. The end is lngDay days
                    ' back, which is the last day of last month. With lngDay 17, the first step
                    ' moves back 16 days to day 1.
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - lngDay), Date.Now).ToString
                    _FromReportDate = DateAdd(DateInterval.Month, -1, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, (0 - lngDay), Date.Now).ToString
                Case qbReportDateMacro.LastMonthToDate
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - lngDay), Date.Now).ToString
                    _FromReportDate = DateAdd(DateInterval.Month, -1, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.LastQuarter
                    ' Int((month-1)/3) gives the current quarter as 0 to 3, which is then turned
                    ' into the first month of the previous quarter: 0 becomes 10 of last year, 1
                    ' stays 1, 2 becomes 4 and 3 becomes 7. For month 8, Int(7/3)=2, giving
                    ' 2*3-2=4, so the range starts on day 1 of month 4.
                    lngQuarter = Int((lngMonth - 1) / 3)

                    If lngQuarter = 0 Then
                        lngQuarter = 10
                        lngYear = lngYear - 1
                    ElseIf lngQuarter = 1 Then
                    Else : lngQuarter = lngQuarter * 3 - 2
                    End If

                    _FromReportDate = DateSerial(lngYear, lngQuarter, 1).ToString
                    ' Adding three months and then taking off one day yields the last day of that
                    ' quarter.
                    _ToReportDate = DateAdd(DateInterval.Month, 3, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, DateTime.Parse(_ToReportDate)).ToString
                Case qbReportDateMacro.LastQuarterToDate
                    ' Same previous-quarter start as LastQuarter, but the range runs to now.
                    lngQuarter = Int((lngMonth - 1) / 3)
                    If lngQuarter = 0 Then
                        lngQuarter = 10
                        lngYear = lngYear - 1
                    ElseIf lngQuarter = 1 Then
                    Else : lngQuarter = lngQuarter * 3 - 2
                    End If

                    _FromReportDate = DateSerial(lngYear, lngQuarter, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.LastWeek
                    ' Weekday with Sunday as first day returns 1 to 7, so subtracting lngDay-1
                    ' days from the date a week ago lands on that week's Sunday, and adding 6 days
                    ' gives its Saturday. If a week ago was a Wednesday, Weekday is 4 and the
                    ' start moves back 3 days.
                    _FromReportDate = DateAdd(DateInterval.WeekOfYear, -1, Date.Now).ToString
                    lngDay = Microsoft.VisualBasic.DateAndTime.Weekday(DateTime.Parse(_FromReportDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - lngDay), DateTime.Parse(_FromReportDate)).ToString()
                    _ToReportDate = DateAdd(DateInterval.Day, 6, DateTime.Parse(_FromReportDate)).ToString()
                Case qbReportDateMacro.LastWeekToDate
                    ' Same Sunday start as LastWeek, ending now.
                    _FromReportDate = DateAdd(DateInterval.WeekOfYear, -1, Date.Now).ToString
                    lngDay = Microsoft.VisualBasic.DateAndTime.Weekday(DateTime.Parse(_FromReportDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - lngDay), DateTime.Parse(_FromReportDate)).ToString()
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.LastYear
                    ' Whole calendar years are built with DateSerial, so both ends fall at
                    ' midnight.
                    _FromReportDate = DateSerial(lngYear - 1, 1, 1).ToString
                    _ToReportDate = DateSerial(lngYear - 1, 12, 31).ToString
                Case qbReportDateMacro.LastYearToDate
                    _FromReportDate = DateSerial(lngYear - 1, 1, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.NextFourWeeks
                    ' The range starts one day from now and ends four weeks after that start.
                    _FromReportDate = DateAdd(DateInterval.Day, 1, Date.Now).ToString
                    _ToReportDate = DateAdd(DateInterval.WeekOfYear, 4, DateTime.Parse(_FromReportDate)).ToString
                Case qbReportDateMacro.NextMonth
                    ' The date one month ahead is rebuilt with DateSerial as day 1 of that month.
                    ' The end is one month later minus one day, the last day of next month.
                    _FromReportDate = DateAdd(DateInterval.Month, 1, Date.Now).ToString
                    _FromReportDate = DateSerial(Microsoft.VisualBasic.DateAndTime.Year(DateTime.Parse(_FromReportDate)), Microsoft.VisualBasic.DateAndTime.Month(DateTime.Parse(_FromReportDate)), 1).ToString
                    _ToReportDate = DateAdd(DateInterval.Month, 1, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, DateTime.Parse(_ToReportDate)).ToString
                Case qbReportDateMacro.NextQuarter
                    ' Each month band maps to the first month of the following quarter, and months
                    ' 10 to 12 roll over to month 1 of next year.
                    Select Case lngMonth
                        Case 1 To 3
                            lngQuarter = 4
                        Case 4 To 6
                            lngQuarter = 7
                        Case 7 To 9
                            lngQuarter = 10
                        Case 10 To 12
                            lngQuarter = 1
                            lngYear = lngYear + 1
                    End Select
                    _FromReportDate = DateSerial(lngYear, lngQuarter, 1)
                    _ToReportDate = DateAdd(DateInterval.Month, 3, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, DateTime.Parse(_ToReportDate)).ToString
                Case qbReportDateMacro.NextWeek
                    ' Moves a week ahead and then back to that week's Sunday; the end is its
                    ' Saturday, six days later.
                    _FromReportDate = DateAdd(DateInterval.WeekOfYear, 1, Date.Now).ToString
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - Microsoft.VisualBasic.DateAndTime.Weekday(DateTime.Parse(_FromReportDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)), DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, 6, DateTime.Parse(_FromReportDate)).ToString
                Case qbReportDateMacro.NextYear
                    _FromReportDate = DateSerial(lngYear + 1, 1, 1).ToString
                    _ToReportDate = DateSerial(lngYear + 1, 12, 31)
                Case qbReportDateMacro.ThisMonth
                    _FromReportDate = DateSerial(lngYear, lngMonth, 1).ToString
                    _ToReportDate = DateAdd(DateInterval.Month, 1, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, DateTime.Parse(_ToReportDate)).ToString
                Case qbReportDateMacro.ThisMonthToDate
                    _FromReportDate = DateSerial(lngYear, lngMonth, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.ThisQuarter
                    ' Int((month-1)/3)*3+1 gives the first month of the current quarter; month 8
                    ' gives Int(7/3)*3+1 = 7.
                    lngQuarter = Int((lngMonth - 1) / 3) * 3 + 1
                    _FromReportDate = DateSerial(lngYear, lngQuarter, 1).ToString
                    _ToReportDate = DateAdd(DateInterval.Month, 3, DateTime.Parse(_FromReportDate)).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, -1, DateTime.Parse(_ToReportDate)).ToString
                Case qbReportDateMacro.ThisQuarterToDate
                    lngQuarter = Int((lngMonth - 1) / 3) * 3 + 1
                    _FromReportDate = DateSerial(lngYear, lngQuarter, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.ThisWeek
                    ' Subtracting one less than the Sunday-based weekday returns to this week's
                    ' Sunday while keeping the current time of day.
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - Microsoft.VisualBasic.DateAndTime.Weekday(Date.Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)), Date.Now).ToString
                    _ToReportDate = DateAdd(DateInterval.Day, 6, DateTime.Parse(_FromReportDate)).ToString
                Case qbReportDateMacro.ThisWeekToDate
                    _FromReportDate = DateAdd(DateInterval.Day, (1 - Microsoft.VisualBasic.DateAndTime.Weekday(Date.Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday)), Date.Now).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.ThisYear
                    _FromReportDate = DateSerial(lngYear, 1, 1).ToString
                    _ToReportDate = DateSerial(lngYear, 12, 31).ToString
                Case qbReportDateMacro.ThisYearToDate
                    _FromReportDate = DateSerial(lngYear, 1, 1).ToString
                    _ToReportDate = Date.Now.ToString
                Case qbReportDateMacro.Today
                    _FromReportDate = Date.Now.ToString
                    _ToReportDate = Date.Now
                Case qbReportDateMacro.Yesterday
                    ' Both outputs hold the same string, one day before now with the current time
                    ' of day.
                    _FromReportDate = DateAdd(DateInterval.Day, -1, Date.Now).ToString
                    _ToReportDate = _FromReportDate
            End Select

        Catch ex As Exception
            ' Errors here are only logged. Any output assigned before the failure keeps that
            ' value.
            glog.LogEntry(gError, ex.Message + ". Method: FromDataMacroToDateRange", gMyName, False)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Each DataExt node's DataExtName is looked up with gDataExtDef.GetCustomFieldPosition for the
    ''' given table. The node's DataExtValue is then written to the ByRef slot with that number.
    ''' </summary>
    Public Sub SetCustomFieldByTableNameQB(_TableNameQB As String, DataExtRetList As Xml.XmlNodeList, ByRef CustomField1 As String, ByRef CustomField2 As String, ByRef CustomField3 As String, ByRef CustomField4 As String, ByRef CustomField5 As String, ByRef CustomField6 As String, ByRef CustomField7 As String, ByRef CustomField8 As String, ByRef CustomField9 As String, ByRef CustomField10 As String, ByRef CustomField11 As String, ByRef CustomField12 As String, ByRef CustomField13 As String, ByRef CustomField14 As String, ByRef CustomField15 As String)
        Try
            Dim CustomFieldName As String = ""
            Dim customFieldPosition As Long = -1
            Dim lngRows As Integer = 0

            ' An empty list changes nothing. Slots not matched by any node keep the caller's
            ' values, and a later node with the same position overwrites an earlier one.
            For lngRows = 0 To DataExtRetList.Count - 1
                Dim xNode As Xml.XmlNode = DataExtRetList.Item(lngRows)
                ' When gPrintCustomFieldName is True, each value is prefixed with its name and a
                ' colon, so a field named Color with value Red becomes Color:Red. Otherwise the
                ' prefix is reset to empty for each node.
                If gPrintCustomFieldName = True Then
                    CustomFieldName = xNode.SelectSingleNode("./DataExtName").InnerText + ":"
                Else
                    CustomFieldName = ""
                End If
                customFieldPosition = gDataExtDef.GetCustomFieldPosition(xNode.SelectSingleNode("./DataExtName").InnerText, _TableNameQB)

                ' Positions outside 1 to 15 match no case, so that node is skipped.
                Select Case customFieldPosition
                    Case 1
                        CustomField1 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 2
                        CustomField2 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 3
                        CustomField3 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 4
                        CustomField4 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 5
                        CustomField5 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 6
                        CustomField6 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 7
                        CustomField7 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 8
                        CustomField8 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 9
                        CustomField9 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 10
                        CustomField10 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 11
                        CustomField11 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 12
                        CustomField12 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 13
                        CustomField13 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 14
                        CustomField14 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                    Case 15
                        CustomField15 = CustomFieldName + xNode.SelectSingleNode("./DataExtValue").InnerText
                End Select
            Next

        Catch ex As Exception
            ' A node missing DataExtName or DataExtValue makes SelectSingleNode return Nothing, so
            ' reading InnerText throws. The error is logged and the remaining nodes are not
            ' processed, while slots already filled stay set.
            glog.LogEntry(gError, ex.Message + ". Method: SetCustomFieldByTableNameQB", gMyName, False)
        End Try
    End Sub


End Module
