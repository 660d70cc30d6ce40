' Charge holds one charge transaction as plain strings and moves it from a database row into
' request XML. SetDataFromDB fills the fields from a row. CheckBeforeSend_AddRq or
' CheckBeforeSend_ModRq then confirms that the fields the request needs are present.
' BuildXml_AddRq or BuildXml_ModRq then appends the matching elements to the shared gXmlBuilder.
' Every method reports failure the same way: it writes a log entry through glog and NewError,
' tagged with gIDKEYUpdating, and the functions also return the message text. An empty return
' means success.
Imports System.Net.Mail
Imports SDKDB10
Imports Enumerations

Public Class Charge

#Region "Properties"

    ''' <summary>
    ''' Nothing in this class reads or fills this list, so any filling happens outside it.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' An empty string stands for "no value" in this field and in every field below. Database nulls
    ''' are mapped to "" on load, and the builders skip any element whose field is "".
    ''' CheckBeforeSend_ModRq rejects an empty TxnID.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' This field is needed for a modify request. BuildXml_ModRq writes it straight after TxnID.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    ''' <summary>
    ''' Quantity, Rate and Amount are stored as text and converted with Decimal.Parse only when XML
    ''' is built. A value that is not numeric therefore fails at build time, not at load time.
    ''' </summary>
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public Rate As String = ""
    Public Amount As String = ""
    Public BalanceRemaining As String = ""
    Public Desc As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public BilledDate As String = ""
    Public DueDate As String = ""
    Public IsPaid As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' SetDataFromDB stores this value lowercased, so code that reads it sees "add" for a stored
    ''' "Add".
    ''' </summary>
    Public Operation As String = ""
#End Region

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so any row object with these named columns
    ''' works. Each non-null value is converted to String implicitly when assigned. A missing column
    ''' throws. The catch block then logs the error, and the fields not yet reached keep their
    ''' previous values, while those already assigned keep their new ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' gIDKEYUpdating is set here, before the other columns are read, so an error later in
            ' this method, or in the check and build methods, is logged against this row's TxnID.
            ' If reading TxnID itself fails, the log carries whatever key was set before.
            gIDKEYUpdating = Me.TxnID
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
            If IsDBNull(dr("CustomerRef_ListID")) Then
                CustomerRef_ListID = ""
            Else
                CustomerRef_ListID = dr("CustomerRef_ListID")
            End If
            If IsDBNull(dr("CustomerRef_FullName")) Then
                CustomerRef_FullName = ""
            Else
                CustomerRef_FullName = dr("CustomerRef_FullName")
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            If IsDBNull(dr("InvSiteRef_ListID")) Then
                InvSiteRef_ListID = ""
            Else
                InvSiteRef_ListID = dr("InvSiteRef_ListID")
            End If
            If IsDBNull(dr("InvSiteRef_FullName")) Then
                InvSiteRef_FullName = ""
            Else
                InvSiteRef_FullName = dr("InvSiteRef_FullName")
            End If
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            End If
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            End If
            If IsDBNull(dr("Quantity")) Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If
            If IsDBNull(dr("UnitOfMeasure")) Then
                UnitOfMeasure = ""
            Else
                UnitOfMeasure = dr("UnitOfMeasure")
            End If
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then
                OverrideUOMSetRef_ListID = ""
            Else
                OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            End If
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then
                OverrideUOMSetRef_FullName = ""
            Else
                OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            End If
            If IsDBNull(dr("Rate")) Then
                Rate = ""
            Else
                Rate = dr("Rate")
            End If
            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            If IsDBNull(dr("BalanceRemaining")) Then
                BalanceRemaining = ""
            Else
                BalanceRemaining = dr("BalanceRemaining")
            End If

            ' MySQL, Oracle and PostgreSQL rows carry the description in a column named "Description";
            ' the other database types use "Desc". Any DbType not listed here leaves Desc at its
            ' prior value.
            Select Case gDatabaseSchema.DbType
                ' QODBC and SQL Server rows both read the column "Desc"; the two branches do the
                ' same thing.
                Case DatabaseType.QODBC
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.PostgreSQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select

            If IsDBNull(dr("ARAccountRef_ListID")) Then
                ARAccountRef_ListID = ""
            Else
                ARAccountRef_ListID = dr("ARAccountRef_ListID")
            End If
            If IsDBNull(dr("ARAccountRef_FullName")) Then
                ARAccountRef_FullName = ""
            Else
                ARAccountRef_FullName = dr("ARAccountRef_FullName")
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
            If IsDBNull(dr("BilledDate")) Then
                BilledDate = ""
            Else
                BilledDate = dr("BilledDate")
            End If
            If IsDBNull(dr("DueDate")) Then
                DueDate = ""
            Else
                DueDate = dr("DueDate")
            End If
            If IsDBNull(dr("IsPaid")) Then
                IsPaid = ""
            Else
                IsPaid = dr("IsPaid")
            End If
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' LCase lowercases the whole value, so mixed case from the database is normalised,
                ' e.g. "Mod" becomes "mod".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' The exception is swallowed here. The caller gets no return value or rethrow, so a
            ' failed load shows up only in the log and the NewError record, and the object may be
            ' partly filled.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Charge: " & gIDKEYUpdating, gMyName)
            NewError("Charge", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when an add request can be built, or a message naming what is missing. A customer
    ''' must be given by ListID or FullName; the other fields are not checked here.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim rm As String = ""
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then
                rm &= "To add a Charge, you need to enter a Customer ListID or FullName."
            End If

            Return rm
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Charge: " & gIDKEYUpdating, gMyName)
            NewError("Charge", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text makes an internal failure look the same as a validation
            ' message: any non-empty result means "do not send".
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Each failed check appends its sentence with no separator. If both TxnID and EditSequence are
    ''' empty, the result is the two sentences run together, which is still non-empty.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim rm As String = ""
            If TxnID = "" Then
                rm &= "To update a Charge record, you have to provide a valid TxnID."
            End If
            If EditSequence = "" Then
                rm &= "To update a Charge record, you have to provide a valid EditSequence."
            End If
            Return rm
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Charge: " & gIDKEYUpdating, gMyName)
            NewError("Charge", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends the add-request body for this charge to gXmlBuilder, in the order written below, and
    ''' returns "" on success. An element is written only when its field is non-empty. If an
    ''' exception occurs partway through, the elements already appended stay in the builder, and the
    ''' method returns the exception message.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Every reference aggregate follows this pattern. It opens only when the ListID or
                ' the FullName is set, and the ListID wins when both are set. For example, ListID
                ' "A" with FullName "B" yields CustomerRef containing only ListID "A". FullName is
                ' written only when ListID is empty.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then .OpenAggregateOnly("CustomerRef")
                If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then .EndAggregate("CustomerRef")
                If TxnDate <> "" Then
                    ' QBFormatDate runs twice, once to test and once to write. When it returns ""
                    ' for a date it cannot format, the element is left out instead of being sent
                    ' empty.
                    If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                End If
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then .OpenAggregateOnly("ItemRef")
                If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then .EndAggregate("ItemRef")
                ' Inventory site and site location are sent only when gQBVersion is above 9 and
                ' the multi-location inventory preference is on. Otherwise these fields are
                ' dropped with no message.
                If gQBVersion > 9 Then
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then .OpenAggregateOnly("InventorySiteRef")
                        If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                        ' Unlike the other references, the site and location aggregates write
                        ' FullName even when ListID is also set, so both child elements can appear
                        ' together.
                        If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then .EndAggregate("InventorySiteRef")
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then .OpenAggregateOnly("InventorySiteLocationRef")
                        If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                        If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then .EndAggregate("InventorySiteLocationRef")
                    End If
                End If
                ' Decimal.Parse uses the current culture and throws on text such as "abc" or
                ' "1,2,3". The catch below turns that into the returned message.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                If Desc <> "" Then .CreateElement("Desc", Desc)
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then .OpenAggregateOnly("ARAccountRef")
                If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then .CreateElement("FullName", ARAccountRef_FullName)
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then .EndAggregate("ARAccountRef")
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then .OpenAggregateOnly("ClassRef")
                If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then .EndAggregate("ClassRef")
                If BilledDate <> "" Then
                    If .QBFormatDate(BilledDate) <> "" Then .CreateElement("BilledDate", .QBFormatDate(BilledDate))
                End If
                If DueDate <> "" Then
                    If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                End If
                ' ExternalGUID is written only by the add request. BuildXml_ModRq never emits it.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Charge: " & gIDKEYUpdating, gMyName)
            NewError("Charge", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' The log and NewError record the method name as "BuildXmlAddRq", without the
            ' underscore.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds the modify-request body the same way BuildXml_AddRq does, but starts with TxnID and
    ''' EditSequence, adds OverrideUOMSetRef after UnitOfMeasure, and omits ExternalGUID. It returns
    ''' "" on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' An empty TxnID or EditSequence is left out here without any error. Only a prior
                ' call to CheckBeforeSend_ModRq stops a modify request from being built without
                ' them.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then .OpenAggregateOnly("CustomerRef")
                If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then .EndAggregate("CustomerRef")
                If TxnDate <> "" Then
                    If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                End If
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then .OpenAggregateOnly("ItemRef")
                If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then .EndAggregate("ItemRef")
                ' The same version and preference gate as in BuildXml_AddRq applies, so site data
                ' set on the object is dropped for versions 9 and below.
                If gQBVersion > 9 Then
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then .OpenAggregateOnly("InventorySiteRef")
                        If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                        If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then .EndAggregate("InventorySiteRef")
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then .OpenAggregateOnly("InventorySiteLocationRef")
                        If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                        If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then .EndAggregate("InventorySiteLocationRef")
                    End If
                End If
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' OverrideUOMSetRef appears only in the modify request, where ListID again wins
                ' over FullName.
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then .OpenAggregateOnly("OverrideUOMSetRef")
                If OverrideUOMSetRef_ListID <> "" Then .CreateElement("ListID", OverrideUOMSetRef_ListID)
                If OverrideUOMSetRef_FullName <> "" And OverrideUOMSetRef_ListID = "" Then .CreateElement("FullName", OverrideUOMSetRef_FullName)
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then .EndAggregate("OverrideUOMSetRef")
                ' As in the add request, a non-numeric Rate or Amount aborts the build at this
                ' point and leaves the elements already written in gXmlBuilder.
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                If Desc <> "" Then .CreateElement("Desc", Desc)
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then .OpenAggregateOnly("ARAccountRef")
                If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then .CreateElement("FullName", ARAccountRef_FullName)
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then .EndAggregate("ARAccountRef")
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then .OpenAggregateOnly("ClassRef")
                If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then .EndAggregate("ClassRef")
                ' A date that QBFormatDate cannot format is left out, so a modify request does not
                ' change that date.
                If BilledDate <> "" Then
                    If .QBFormatDate(BilledDate) <> "" Then .CreateElement("BilledDate", .QBFormatDate(BilledDate))
                End If
                If DueDate <> "" Then
                    If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Charge: " & gIDKEYUpdating, gMyName)
            NewError("Charge", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' As in the other functions, the caller sees the exception text as the return value.
            ' Any non-empty result means the XML in gXmlBuilder is incomplete.
            Return ex.Message
        End Try
    End Function

End Class
