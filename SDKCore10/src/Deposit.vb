''' <summary>
''' Carries one deposit transaction as string fields, plus child lists of cash-back and deposit-line
''' records. SetDataFromDB fills the fields from a row object, turning DBNull into an empty string,
''' and stores TxnID in the global gIDKEYUpdating. Every error message in the class names that
''' global key. CheckBeforeSend_AddRq and CheckBeforeSend_ModRq collect validation messages into one
''' string and pass it on to the child records. BuildXml_AddRq and BuildXml_ModRq append elements to
''' the shared global gXmlBuilder, header fields first and deposit lines last. Each returns an empty
''' string on success and the exception message on failure.
''' </summary>
Public Class Deposit
    ''' <summary>
    ''' Only the first entry is ever validated or written; CheckBeforeSend_AddRq reports an error
    ''' when more than one is present.
    ''' </summary>
    Public cashBackInfoRetList As New List(Of CashBackInfoRet)
    ''' <summary>
    ''' Every entry is validated and written, in list order, after the header elements.
    ''' </summary>
    Public depositLineRetList As New List(Of DepositLineRet)
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' When building, this is passed through xmlBuilder.QBFormatDate, and the element is written
    ''' only if that returns a non-empty string.
    ''' </summary>
    Public TxnDate As String = ""
    Public DepositToAccountRef_ListID As String = ""
    Public DepositToAccountRef_FullName As String = ""
    Public Memo As String = ""
    Public DepositTotal As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Kept as text; both build methods convert it with Decimal.Parse, so a non-numeric value makes
    ''' them stop and return the exception message.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public DepositTotalInHomeCurrency As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    'NOT INCLUDED IN THE SDK UI
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound, so any object with an Item accessor taking a column name works here. A
    ''' missing column throws and the catch logs it. Fields assigned before that point keep their
    ''' new values, and later fields keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("TxnID")) Then
                Me.TxnID = ""
            Else
                Me.TxnID = dr.Item("TxnID")
            End If

            ' Set right after TxnID so that errors logged here and in the later check and build
            ' methods name this record. A failure before this line logs the previous record's key
            ' instead.
            gIDKEYUpdating = Me.TxnID

            If IsDBNull(dr.Item("TimeCreated")) Then
                Me.TimeCreated = ""
            Else
                Me.TimeCreated = dr.Item("TimeCreated")
            End If

            If IsDBNull(dr.Item("TimeModified")) Then
                Me.TimeModified = ""
            Else
                Me.TimeModified = dr.Item("TimeModified")
            End If

            If IsDBNull(dr.Item("EditSequence")) Then
                Me.EditSequence = ""
            Else
                Me.EditSequence = dr.Item("EditSequence")
            End If

            If IsDBNull(dr.Item("TxnNumber")) Then
                Me.TxnNumber = ""
            Else
                Me.TxnNumber = dr.Item("TxnNumber")
            End If

            If IsDBNull(dr.Item("TxnDate")) Then
                Me.TxnDate = ""
            Else
                Me.TxnDate = dr.Item("TxnDate")
            End If

            If IsDBNull(dr.Item("DepositToAccountRef_ListID")) Then
                Me.DepositToAccountRef_ListID = ""
            Else
                Me.DepositToAccountRef_ListID = dr.Item("DepositToAccountRef_ListID")
            End If

            If IsDBNull(dr.Item("DepositToAccountRef_FullName")) Then
                Me.DepositToAccountRef_FullName = ""
            Else
                Me.DepositToAccountRef_FullName = dr.Item("DepositToAccountRef_FullName")
            End If

            If IsDBNull(dr.Item("Memo")) Then
                Me.Memo = ""
            Else
                Me.Memo = dr.Item("Memo")
            End If

            If IsDBNull(dr.Item("DepositTotal")) Then
                Me.DepositTotal = ""
            Else
                Me.DepositTotal = dr.Item("DepositTotal")
            End If

            If IsDBNull(dr.Item("CurrencyRef_ListID")) Then
                Me.CurrencyRef_ListID = ""
            Else
                Me.CurrencyRef_ListID = dr.Item("CurrencyRef_ListID")
            End If

            If IsDBNull(dr.Item("CurrencyRef_FullName")) Then
                Me.CurrencyRef_FullName = ""
            Else
                Me.CurrencyRef_FullName = dr.Item("CurrencyRef_FullName")
            End If

            If IsDBNull(dr.Item("ExchangeRate")) Then
                Me.ExchangeRate = ""
            Else
                Me.ExchangeRate = dr.Item("ExchangeRate")
            End If

            If IsDBNull(dr.Item("DepositTotalInHomeCurrency")) Then
                Me.DepositTotalInHomeCurrency = ""
            Else
                Me.DepositTotalInHomeCurrency = dr.Item("DepositTotalInHomeCurrency")
            End If

            If IsDBNull(dr.Item("ExternalGUID")) Then
                Me.ExternalGUID = ""
            Else
                Me.ExternalGUID = dr.Item("ExternalGUID")
            End If
            If IsDBNull(dr.Item("UserData")) Then
                Me.UserData = ""
            Else
                Me.UserData = dr.Item("UserData")
            End If

            If IsDBNull(dr.Item("Operation")) Then
                Me.Operation = ""
            Else
                Me.Operation = LCase(dr.Item("Operation"))
            End If
        Catch ex As Exception
            ' The error is logged and recorded but not rethrown, so the caller gets no sign that
            ' loading stopped partway.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Deposit: " + gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns all problems as one string with no separators, or an empty string when the deposit
    ''' may be added. For example, a deposit with no account ref and two cash-back entries yields
    ''' both messages joined end to end.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim strError As String = ""

            ' Either ListID or FullName satisfies this check; when both are set, BuildXml_AddRq
            ' sends only the ListID.
            If Me.DepositToAccountRef_ListID = "" And Me.DepositToAccountRef_FullName = "" Then
                strError = strError + "To add a Deposit, you need to enter a DepositToAccountRef ListID or FullName."
            End If

            If cashBackInfoRetList.Count > 1 Then
                strError = strError & "You can only link one CashBackInfo to a Deposit record. You are linking: " & cashBackInfoRetList.Count & "."
            End If

            ' The check gets the accumulated strError, and Exit For limits it to the first entry.
            ' This matches the single CashBackInfo that the build methods write.
            For Each curCashBackInfo As CashBackInfoRet In cashBackInfoRetList
                curCashBackInfo.CheckBeforeSend_AddRq(strError)
                Exit For
            Next
            For Each curDepositLine As DepositLineRet In depositLineRetList
                curDepositLine.CheckBeforeSend_AddRq(strError)
            Next

            ' An empty result is the only success signal the caller gets.
            Return strError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. Deposit: " + gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception message comes back in the same form as a validation error, so a crash
            ' reads as a failed check.
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Only TxnID and EditSequence are required here; unlike the add check, the account ref and the
    ''' cash-back count are not checked.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim strError As String = ""

            If Me.TxnID = "" Then
                strError = strError + "To update a Deposit record, you have to provide a valid TxnID."
            End If

            If Me.EditSequence = "" Then
                strError = strError + "To update a Deposit record, you have to provide a valid EditSequence."
            End If

            ' Each line applies its own update rules, starting from the messages already
            ' collected.
            For Each curDepositLine As DepositLineRet In depositLineRetList
                curDepositLine.CheckBeforeSend_ModRq(strError)
            Next

            Return strError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. Deposit: " + gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes into the shared global builder instead of returning XML; the string result is empty
    ''' on success or holds the exception message. Elements go out in the order of these calls, and
    ''' no enclosing request aggregate is opened or closed here.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim xmlBuilder As XMLBLDR = gXmlBuilder

            If Me.TxnDate <> "" Then
                ' QBFormatDate is called twice, once to test for an empty result and once to get
                ' the value; an empty result leaves TxnDate out rather than failing.
                If xmlBuilder.QBFormatDate(Me.TxnDate) <> "" Then xmlBuilder.CreateElement("TxnDate", xmlBuilder.QBFormatDate(Me.TxnDate))
            End If
            If Me.DepositToAccountRef_ListID <> "" Or Me.DepositToAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("DepositToAccountRef", "", "", "")
                If Me.DepositToAccountRef_ListID <> "" Then xmlBuilder.CreateElement("ListID", Me.DepositToAccountRef_ListID)
                ' FullName is written only when ListID is empty, so with both set only the ListID
                ' is sent.
                If Me.DepositToAccountRef_FullName <> "" And Me.DepositToAccountRef_ListID = "" Then xmlBuilder.CreateElement("FullName", Me.DepositToAccountRef_FullName)
                xmlBuilder.EndAggregate("DepositToAccountRef")
            End If
            If Me.Memo <> "" Then xmlBuilder.CreateElement("Memo", Me.Memo)

            For Each curCashBackInfo As CashBackInfoRet In cashBackInfoRetList
                curCashBackInfo.BuildXml_AddRq()
                Exit For
            Next

            If Me.CurrencyRef_ListID <> "" Or Me.CurrencyRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("CurrencyRef", "", "", "")
                If Me.CurrencyRef_ListID <> "" Then xmlBuilder.CreateElement("ListID", Me.CurrencyRef_ListID)
                If Me.CurrencyRef_FullName <> "" And Me.CurrencyRef_ListID = "" Then xmlBuilder.CreateElement("FullName", Me.CurrencyRef_FullName)
                xmlBuilder.EndAggregate("CurrencyRef")
            End If
            ' Decimal.Parse follows the current culture. A value it cannot read throws, and the
            ' elements already written stay in the builder while the method returns the error.
            If Me.ExchangeRate <> "" Then xmlBuilder.CreateElement("ExchangeRate", xmlBuilder.QBFormatDecimal(Decimal.Parse(Me.ExchangeRate)))

            If Me.ExternalGUID <> "" Then xmlBuilder.CreateElement("ExternalGUID", Me.ExternalGUID)

            ' Deposit lines are written last, after every header element.
            For Each curDepositLine As DepositLineRet In depositLineRetList
                curDepositLine.BuildXml_AddRq()
            Next

            ' Only the local reference is cleared; gXmlBuilder still holds the builder and its
            ' content for the caller.
            xmlBuilder = Nothing

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. Deposit: " + gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Follows the same layout as BuildXml_AddRq, except that TxnID and EditSequence come first and
    ''' ExternalGUID is not written.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim xmlBuilder As XMLBLDR = gXmlBuilder

            If Me.TxnID <> "" Then xmlBuilder.CreateElement("TxnID", Me.TxnID)
            If Me.EditSequence <> "" Then xmlBuilder.CreateElement("EditSequence", Me.EditSequence)
            If Me.TxnDate <> "" Then
                If xmlBuilder.QBFormatDate(Me.TxnDate) <> "" Then xmlBuilder.CreateElement("TxnDate", xmlBuilder.QBFormatDate(Me.TxnDate))
            End If
            If Me.DepositToAccountRef_ListID <> "" Or Me.DepositToAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("DepositToAccountRef", "", "", "")
                If Me.DepositToAccountRef_ListID <> "" Then xmlBuilder.CreateElement("ListID", Me.DepositToAccountRef_ListID)
                If Me.DepositToAccountRef_FullName <> "" And Me.DepositToAccountRef_ListID = "" Then xmlBuilder.CreateElement("FullName", Me.DepositToAccountRef_FullName)
                xmlBuilder.EndAggregate("DepositToAccountRef")
            End If
            If Me.Memo <> "" Then xmlBuilder.CreateElement("Memo", Me.Memo)

            ' Only the first cash-back entry is written, even though CheckBeforeSend_ModRq does
            ' not limit the count.
            For Each curCashBackInfo As CashBackInfoRet In cashBackInfoRetList
                curCashBackInfo.BuildXml_ModRq()
                Exit For
            Next

            If Me.CurrencyRef_ListID <> "" Or Me.CurrencyRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("CurrencyRef", "", "", "")
                If Me.CurrencyRef_ListID <> "" Then xmlBuilder.CreateElement("ListID", Me.CurrencyRef_ListID)
                If Me.CurrencyRef_FullName <> "" And Me.CurrencyRef_ListID = "" Then xmlBuilder.CreateElement("FullName", Me.CurrencyRef_FullName)
                xmlBuilder.EndAggregate("CurrencyRef")
            End If
            ' The parse failure described for the add request applies here too, and leaves the
            ' TxnID, EditSequence and earlier elements already in the builder.
            If Me.ExchangeRate <> "" Then xmlBuilder.CreateElement("ExchangeRate", xmlBuilder.QBFormatDecimal(Decimal.Parse(Me.ExchangeRate)))

            For Each curDepositLine As DepositLineRet In depositLineRetList
                curDepositLine.BuildXml_ModRq()
            Next

            xmlBuilder = Nothing

            ' An empty string means success, the same convention the check methods use.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. Deposit: " + gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
