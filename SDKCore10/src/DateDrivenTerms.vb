''' <summary>
''' Holds one date-driven terms record as strings, fills it from a database row, checks its required
''' values and writes it as request elements into the shared XML builder. SetDataFromDB turns null
''' columns into empty strings and stores ListID in gIDKEYUpdating, which the error handlers of all
''' three methods put into their log and error entries as the record key. That key only matches this
''' record once SetDataFromDB has run. CheckBeforeSend_AddRq and BuildXml_AddRq both return an empty
''' string on success and message text otherwise.
''' </summary>
Public Class DateDrivenTerms
    'Const
    Public Const TableNameDB = "datedriventerms"      'Should be Lowercase because this is the name of the SQL Table
    Public Const TableNameQB = "DateDrivenTerms"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.DateDrivenTerms
    'Fields
    Public ListID As String = ""

    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public DayOfMonthDue As String = ""
    Public DueNextMonthDays As String = ""
    Public DiscountDayOfMonth As String = ""
    Public DiscountPct As String = ""
    Public UserData As String = ""
    Public Operation As String = ""


    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' The key is set before the other columns are read, so an exception on a later column
            ' is reported under this record's ListID.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("DayOfMonthDue")) Then
                DayOfMonthDue = ""
            Else
                DayOfMonthDue = dr("DayOfMonthDue")
            End If
            If IsDBNull(dr("DueNextMonthDays")) Then
                DueNextMonthDays = ""
            Else
                DueNextMonthDays = dr("DueNextMonthDays")
            End If
            If IsDBNull(dr("DiscountDayOfMonth")) Then
                DiscountDayOfMonth = ""
            Else
                DiscountDayOfMonth = dr("DiscountDayOfMonth")
            End If
            If IsDBNull(dr("DiscountPct")) Then
                DiscountPct = ""
            Else
                DiscountPct = dr("DiscountPct")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Lowercased so callers can compare it in one case, for example "ADD" becomes
                ' "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DateDrivenTerms: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim BeforeSend As String = ""
            ' Messages are appended with no separator, so with both values missing the result is
            ' the two sentences run together.
            If Name = "" Then
                BeforeSend &= "To add a Date Driven Term record, you need to enter a name."
            End If
            If DayOfMonthDue = "" Then
                BeforeSend &= "To add a Date Driven Term record, you need to enter a Day Of Month Due."
            End If
            Return BeforeSend
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DateDrivenTerms: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text makes the result non-empty, so the caller sees a failed
            ' check rather than a ready record.
            Return ex.Message
        End Try
    End Function

    Public Function BuildXml_AddRq() As String
        Try
            ' The elements are appended to whatever aggregate the caller currently has open in the
            ' shared builder, because no aggregate is opened here.
            Dim gb As XMLBLDR = gXmlBuilder
            ' Empty fields are left out of the request entirely instead of being sent as empty
            ' elements.
            If Name <> "" Then gb.CreateElement("Name", Name)
            If IsActive <> "" Then gb.CreateElement("IsActive", gb.QBFormatBoolean(IsActive))
            If DayOfMonthDue <> "" Then gb.CreateElement("DayOfMonthDue", DayOfMonthDue)
            If DueNextMonthDays <> "" Then gb.CreateElement("DueNextMonthDays", DueNextMonthDays)
            If DiscountDayOfMonth <> "" Then gb.CreateElement("DiscountDayOfMonth", DiscountDayOfMonth)
            ' A DiscountPct that Decimal.Parse rejects throws. The catch then returns the message,
            ' but elements already written for the earlier fields stay in the builder.
            If DiscountPct <> "" Then gb.CreateElement("DiscountPct", gb.QBFormatDecimal(Decimal.Parse(DiscountPct)))
            ' This clears only the local reference, and gXmlBuilder keeps the built content.
            gb = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DateDrivenTerms: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
