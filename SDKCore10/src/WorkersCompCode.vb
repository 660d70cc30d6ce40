' Holds one workers' compensation code record as strings, fills it from a database row, checks it,
' and writes its add or modify request elements into the shared gXmlBuilder. SetDataFromDB copies
' the row into the fields and puts ListID into gIDKEYUpdating, which every error message in the
' class then reports. The CheckBeforeSend functions return accumulated error text, and the
' BuildXml functions append elements, including one RateEntry aggregate per item of
' rateHistoryList. Each method catches its own exceptions, logs them and calls NewError, so
' callers see failures only through returned text or the log.
Imports Enumerations
Public Class WorkersCompCode

    ''' <summary>
    ''' SetDataFromDB does not fill this list. CheckBeforeSend_AddRq needs at least one entry, and
    ''' each entry becomes one RateEntry aggregate in the built xml.
    ''' </summary>
    Public rateHistoryList As New List(Of RateHistory)

    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public [Desc] As String = ""
    Public CurrentRate As String = ""
    Public CurrentEffectiveDate As String = ""
    Public NextRate As String = ""
    Public NextEffectiveDate As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Stored lowercased by SetDataFromDB, so comparisons against it should use lowercase text.
    ''' </summary>
    Public Operation As String = ""

#Region "Read & GetData"
    ''' <summary>
    ''' Columns are read by name, so the row must expose every column used here. A missing column
    ''' throws; the exception is logged, fields assigned before it keep their new values, and the
    ''' rest keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            '' Basic Object
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after ListID so that a failure later in this method, and errors in the
            ' other methods, name this record.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")

            '' With description difference 
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then [Desc] = "" Else [Desc] = dr("Desc")
                Case DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then [Desc] = "" Else [Desc] = dr("Desc")
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then [Desc] = "" Else [Desc] = dr("Description")
                ' MySQL, Oracle and Manual schemas name this column Description; the other types use
                ' Desc. A DbType not listed here leaves Desc unchanged.
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then [Desc] = "" Else [Desc] = dr("Description")
                Case DatabaseType.Manual
                    If IsDBNull(dr("Description")) Then [Desc] = "" Else [Desc] = dr("Description")
            End Select

            If IsDBNull(dr("CurrentRate")) Then CurrentRate = "" Else CurrentRate = dr("CurrentRate")
            If IsDBNull(dr("CurrentEffectiveDate")) Then CurrentEffectiveDate = "" Else CurrentEffectiveDate = dr("CurrentEffectiveDate")
            If IsDBNull(dr("NextRate")) Then NextRate = "" Else NextRate = dr("NextRate")
            If IsDBNull(dr("NextEffectiveDate")) Then NextEffectiveDate = "" Else NextEffectiveDate = dr("NextEffectiveDate")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased here, unlike every other field, which is copied as read.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. WorkersCompCode: " & gIDKEYUpdating, gMyName, False)
            NewError("WorkersCompCode", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#Region "CheckBeforeSend"
    ''' <summary>
    ''' Messages are joined with no separator, and an empty result means the record passed. For
    ''' example, an empty Name with an empty rateHistoryList returns both sentences run together.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim strError = ""

            If Name = "" Then strError &= "To add a WorkersCompCode, you need to enter a name."
            If rateHistoryList.Count = 0 Then strError &= "To add a WorkersCompCode, you need to enter at least one RateHistory."

            Return strError

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. WorkersCompCode: " & gIDKEYUpdating, gMyName, False)
            NewError("WorkersCompCode", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Only ListID and EditSequence are required for a modify; Name and the rate list are not
    ''' checked.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim strError = ""

            If ListID = "" Then strError &= "To update an WorkersCompCode record, you have to provide a valid ListID."
            If EditSequence = "" Then strError &= "To update an WorkersCompCode record, you have to provide a valid EditSequence."

            Return strError

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. WorkersCompCode: " & gIDKEYUpdating, gMyName, False)
            NewError("WorkersCompCode", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

#End Region

#Region "BuildXml"
    ''' <summary>
    ''' Builds the xml for a workers comp code.
    ''' </summary>
    ''' <returns>String if error.</returns>
    Public Function BuildXml_AddRq() As String
        ' Only non-empty fields are written, so an empty field is left out of the request rather
        ' than sent blank. IsActive passes through QBFormatBoolean before it is written.
        Try
            With gXmlBuilder
                If Not Name = "" Then .CreateElement("Name", Name)
                If Not IsActive = "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Not [Desc] = "" Then .CreateElement("Desc", [Desc])

                For Each Rate As RateHistory In rateHistoryList
                    ' Each entry opens and closes its own RateEntry, so an entry whose Rate and
                    ' EffectiveDate are both empty still produces an empty RateEntry aggregate.
                    .OpenAggregateOnly("RateEntry", "", "", "")

                    ' Decimal.Parse uses the current culture and throws on text that is not a
                    ' number. The catch then returns the exception message instead of an empty
                    ' string, and elements already written to gXmlBuilder are not removed here.
                    If Not Rate.Rate = "" Then .CreateElement("Rate", .QBFormatDecimal(Decimal.Parse(Rate.Rate)))
                    If Not Rate.EffectiveDate = "" Then .CreateElement("EffectiveDate", .QBFormatDate(Rate.EffectiveDate))

                    .EndAggregate("RateEntry")
                Next

            End With

            ' An empty string tells the caller that building succeeded.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. WorkersCompCode: " & gIDKEYUpdating, gMyName, False)
            NewError("WorkersCompCode", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' ListID and EditSequence open the modify request, followed by the same fields and
                ' rate entries as the add request.
                If Not ListID = "" Then .CreateElement("ListID", ListID)
                If Not EditSequence = "" Then .CreateElement("EditSequence", EditSequence)
                If Not Name = "" Then .CreateElement("Name", Name)
                If Not IsActive = "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Not [Desc] = "" Then .CreateElement("Desc", [Desc])

                ' Entries are written in the list's current order; this method does not call
                ' SortRateHistoryBySeqNum.
                For Each Rate As RateHistory In rateHistoryList
                    .OpenAggregateOnly("RateEntry", "", "", "")

                    If Not Rate.Rate = "" Then .CreateElement("Rate", .QBFormatDecimal(Decimal.Parse(Rate.Rate)))
                    If Not Rate.EffectiveDate = "" Then .CreateElement("EffectiveDate", .QBFormatDate(Rate.EffectiveDate))

                    .EndAggregate("RateEntry")
                Next

            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. WorkersCompCode: " & gIDKEYUpdating, gMyName, False)
            NewError("WorkersCompCode", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

#End Region

#Region "Sort"

    ''' <summary>
    ''' Replaces rateHistoryList with a new list ordered by SeqNum ascending. LINQ Order By is
    ''' stable, so entries with equal SeqNum keep their previous relative order.
    ''' </summary>
    Private Sub SortRateHistoryBySeqNum()
        Try

            rateHistoryList = (From RateHistory In rateHistoryList
                              Order By RateHistory.SeqNum Ascending).ToList

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortRateHistoryBySeqNum. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "SortRateHistoryBySeqNum", ex.Message, gIDKEYUpdating)

        End Try

    End Sub

#End Region


End Class
