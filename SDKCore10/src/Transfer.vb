' Holds one transfer transaction as strings, loads it from a database row, checks it, and writes
' its XML body for add or modify requests into the shared gXmlBuilder. SetDataFromDB fills the
' fields and copies TxnID into gIDKEYUpdating. That global tags every error logged by the other
' methods. CheckBeforeSend_AddRq and CheckBeforeSend_ModRq return an error text, where empty means
' the record passes. BuildXml_AddRq and BuildXml_ModRq append elements in a fixed order and return
' "" on success or the exception message on failure. Option Strict Off lets the Object row be
' indexed late-bound and its values be assigned to String fields implicitly.
Option Strict Off
Option Explicit On

''' <summary>
''' Every field is a String that defaults to "". The builders treat "" as "not set" and omit the
''' matching element.
''' </summary>
Public Class Transfer
#Region "Public Properties/Fields"

    Public TxnID As String = ""

    Public TimeCreated As String = ""

    Public TimeModified As String = ""

    Public EditSequence As String = ""

    Public TxnNumber As String = ""

    Public TxnDate As String = ""

    Public TransferFromAccountRef_ListID As String = ""

    Public TransferFromAccountRef_FullName As String = ""

    Public FromAccountBalance As String = ""

    Public TransferToAccountRef_ListID As String = ""

    Public TransferToAccountRef_FullName As String = ""

    Public ToAccountBalance As String = ""

    Public ClassRef_ListID As String = ""

    Public ClassRef_FullName As String = ""

    ''' <summary>
    ''' Kept as text and parsed with Decimal.Parse only when XML is built, so a non-numeric value
    ''' fails there rather than on load.
    ''' </summary>
    Public Amount As String = ""

    Public Memo As String = ""

    Public UserData As String = ""

    ''' <summary>
    ''' Stored lowercased by SetDataFromDB. No method in this class reads it.
    ''' </summary>
    Public Operation As String = ""

#End Region

#Region "Public Method"

    ''' <summary>
    ''' Set data from Data Base, mapping the field to the property/values of this class. 1 row.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        ' An exception here stops the load part-way. Fields assigned before the failing column
        ' keep their new values, and later fields keep whatever they held before.
        Try

            ' A DBNull column becomes "", so the builders skip it instead of writing an empty
            ' element.
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                ' With Option Strict Off the column value is converted to String implicitly, so a
                ' non-string column is stored as its default string form.
                TxnID = dr("TxnID")
            End If

            ' Set straight after TxnID so every later log entry for this record carries its ID. If
            ' TxnID itself fails to load, messages still show the previous record's ID.
            gIDKEYUpdating = TxnID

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

            If IsDBNull(dr("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If

            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If

            If IsDBNull(dr("TransferFromAccountRef_ListID")) Then
                TransferFromAccountRef_ListID = ""
            Else
                TransferFromAccountRef_ListID = dr("TransferFromAccountRef_ListID")
            End If

            If IsDBNull(dr("TransferFromAccountRef_FullName")) Then
                TransferFromAccountRef_FullName = ""
            Else
                TransferFromAccountRef_FullName = dr("TransferFromAccountRef_FullName")
            End If

            If IsDBNull(dr("TransferToAccountRef_ListID")) Then
                TransferToAccountRef_ListID = ""
            Else
                ' Both to-account fields are lowercased, unlike the from-account fields. For
                ' example, "Checking" is stored and later sent as "checking".
                TransferToAccountRef_ListID = LCase(dr("TransferToAccountRef_ListID"))
            End If

            If IsDBNull(dr("TransferToAccountRef_FullName")) Then
                TransferToAccountRef_FullName = ""
            Else
                TransferToAccountRef_FullName = LCase(dr("TransferToAccountRef_FullName"))
            End If

            If IsDBNull(dr("ToAccountBalance")) Then
                ToAccountBalance = ""
            Else
                ToAccountBalance = dr("ToAccountBalance")
            End If

            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If

            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Lowercased, so a stored "MOD" becomes "mod".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' The failure is logged, then also recorded through NewError with the same record ID.
            ' The method itself returns nothing to signal it.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Check the data before sending the Add RQ to QB. We are supporing Add. 
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try

            ' No field is checked for an add, so this always returns "" unless something throws.
            Dim ErrMsg As String = ""

            Return ErrMsg

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Check the data before sending the Mod RQ to QB. We are supporing Mod. 
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try

            Dim ErrMsg As String = ""

            ' Both checks run independently and their messages are joined with no separator. If
            ' TxnID and EditSequence are both empty, the result is the two sentences run together.
            If TxnID = "" Then
                ErrMsg = ErrMsg & "To update a Transfer record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                ErrMsg = ErrMsg & "To update a Transfer record, you have to provide a valid EditSequence."
            End If

            ' An empty result means the record may be sent as a modify request.
            Return ErrMsg

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Build the xml structure for QB AddRq
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try

            ' Only child elements are appended to the shared builder here. No request aggregate is
            ' opened or closed in this method, and element order follows call order.
            With gXmlBuilder

                'Refer to the spec or in Accordance with tests (Testing and Debugging, Design Stage)

                If TxnDate <> "" Then
                    ' The date is written only when QBFormatDate gives a non-empty result for it.
                    ' It is formatted a second time for the element itself.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                ' The reference is opened when either part is set, and ListID wins. With ListID
                ' "80" and FullName "Bank", only ListID is written. With ListID "" and FullName
                ' "Bank", only FullName is written.
                If TransferFromAccountRef_ListID <> "" Or TransferFromAccountRef_FullName <> "" Then

                    .OpenAggregateOnly("TransferFromAccountRef", "", "", "")

                    If TransferFromAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferFromAccountRef_ListID)
                    End If

                    If TransferFromAccountRef_FullName <> "" And TransferFromAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferFromAccountRef_FullName)
                    End If

                    ' Each OpenAggregateOnly is paired with this EndAggregate inside the same If,
                    ' so the reference is always closed when opened.
                    .EndAggregate("TransferFromAccountRef")
                End If

                ' Same rule as the from-account: ListID first, FullName only when ListID is empty.
                If TransferToAccountRef_ListID <> "" Or TransferToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TransferToAccountRef", "", "", "")

                    If TransferToAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferToAccountRef_ListID)
                    End If

                    If TransferToAccountRef_FullName <> "" And TransferToAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferToAccountRef_FullName)
                    End If
                    .EndAggregate("TransferToAccountRef")
                End If

                ' Class reference follows the same ListID-over-FullName rule.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")

                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If

                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If

                If Amount <> "" Then
                    ' Decimal.Parse follows the current culture. If the text cannot be parsed, the
                    ' exception is caught below, and any elements already appended stay in
                    ' gXmlBuilder.
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If


            End With

            ' "" tells the caller the body was built without error.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' The exception message is returned so the caller can tell failure from the "" success
            ' value.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Build the xml structure for QB ModRq
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try

            With gXmlBuilder

                'Refer to the spec or in Accordance with tests (Testing and Debugging, Design Stage)

                If TxnID <> "" Then
                    ' TxnID and EditSequence are written first, ahead of the fields shared with
                    ' the add body. CheckBeforeSend_ModRq is the method that rejects either one
                    ' being empty.
                    .CreateElement("TxnID", TxnID)
                End If

                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If

                ' Same date rule as the add body: written only when formatting gives a non-empty
                ' value.
                If TxnDate <> "" Then
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                ' From-account reference: opened when either part is set, with ListID taking
                ' precedence over FullName.
                If TransferFromAccountRef_ListID <> "" Or TransferFromAccountRef_FullName <> "" Then

                    .OpenAggregateOnly("TransferFromAccountRef", "", "", "")

                    If TransferFromAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferFromAccountRef_ListID)
                    End If

                    If TransferFromAccountRef_FullName <> "" And TransferFromAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferFromAccountRef_FullName)
                    End If

                    .EndAggregate("TransferFromAccountRef")
                End If

                ' The to-account values may already be lowercase, because SetDataFromDB lowercased
                ' them.
                If TransferToAccountRef_ListID <> "" Or TransferToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TransferToAccountRef", "", "", "")

                    If TransferToAccountRef_ListID <> "" Then
                        .CreateElement("ListID", TransferToAccountRef_ListID)
                    End If

                    If TransferToAccountRef_FullName <> "" And TransferToAccountRef_ListID = "" Then
                        .CreateElement("FullName", TransferToAccountRef_FullName)
                    End If
                    .EndAggregate("TransferToAccountRef")
                End If

                ' Class reference, with the same precedence of ListID over FullName.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")

                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If

                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If

                ' Same parsing as the add body: bad text throws and leaves partial output in the
                ' builder.
                If Amount <> "" Then
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If

            End With

            ' "" signals that the modify body was built without error.
            Return ""

        Catch ex As Exception
            ' Logged under the method's own name, then returned as the message so the caller can
            ' see it.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Transfer: " & gIDKEYUpdating, gMyName, False)
            NewError("Transfer", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

#End Region
End Class
