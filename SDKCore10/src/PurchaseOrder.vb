''' <summary>
''' Holds one purchase order as flat string fields, loads it from a database row, checks it before
''' an update, and writes it as add or modify request content into the shared global builder
''' gXmlBuilder. SetDataFromDB runs first: it turns every null column into an empty string and
''' stores TxnID in the global gIDKEYUpdating, which every error handler in the class uses to name
''' the failing record. Throughout the class an empty string means "not supplied", so the build
''' methods emit an element or aggregate only when its field is non-empty, and unset fields leave no
''' trace in the output. Line items in purchaseOrderLineRetList can be reordered by
''' SortPurchaseOrderLineRetBySeqNum and are then written after the header fields by their own build
''' methods. Each method catches its own exceptions and logs them through glog and NewError, and the
''' functions return the exception message as their result.
''' </summary>
Public Class PurchaseOrder
    Public linkedTxnList As List(Of LinkedTxn) = New List(Of LinkedTxn)
    ''' <summary>
    ''' Line items of the order. Both build methods walk this list after the header fields.
    ''' SortPurchaseOrderLineRetBySeqNum assigns a new, reordered list to this field, so a reference
    ''' to the old list taken before sorting keeps the old order.
    ''' </summary>
    Public purchaseOrderLineRetList As List(Of PurchaseOrderLineRet) = New List(Of PurchaseOrderLineRet)
    Public purchaseOrderLineGroupRetList As List(Of PurchaseOrderLineGroupRet) = New List(Of PurchaseOrderLineGroupRet)

    ''' <summary>
    ''' Every header field is a string that starts out empty, and the builders read empty as "leave
    ''' out". A value of any column type reaches these fields through implicit conversion in
    ''' SetDataFromDB.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' Reference fields come in ListID/FullName pairs. The build methods write ListID when it is
    ''' present, and for most references they write FullName only when ListID is empty, so ListID
    ''' wins when both are filled.
    ''' </summary>
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public ShipToEntityRef_ListID As String = ""
    Public ShipToEntityRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    ''' <summary>
    ''' Dates are kept as raw text and only reshaped by QBFormatDate at build time. A date that
    ''' QBFormatDate turns into an empty string is left out of the request instead of raising an
    ''' error.
    ''' </summary>
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public VendorAddress_Addr1 As String = ""
    Public VendorAddress_Addr2 As String = ""
    Public VendorAddress_Addr3 As String = ""
    Public VendorAddress_Addr4 As String = ""
    Public VendorAddress_Addr5 As String = ""
    Public VendorAddress_City As String = ""
    Public VendorAddress_State As String = ""
    Public VendorAddress_PostalCode As String = ""
    Public VendorAddress_Country As String = ""
    Public VendorAddress_Note As String = ""
    Public ShipAddress_Addr1 As String = ""
    Public ShipAddress_Addr2 As String = ""
    Public ShipAddress_Addr3 As String = ""
    Public ShipAddress_Addr4 As String = ""
    Public ShipAddress_Addr5 As String = ""
    Public ShipAddress_City As String = ""
    Public ShipAddress_State As String = ""
    Public ShipAddress_PostalCode As String = ""
    Public ShipAddress_Country As String = ""
    Public ShipAddress_Note As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public DueDate As String = ""
    Public ExpectedDate As String = ""
    Public ShipMethodRef_ListID As String = ""
    Public ShipMethodRef_FullName As String = ""
    Public FOB As String = ""
    ''' <summary>
    ''' TotalAmount, TotalAmountInHomeCurrency and IsFullyReceived are loaded from the row, but
    ''' neither build method writes them.
    ''' </summary>
    Public TotalAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' ExchangeRate is stored as text but goes through Decimal.Parse when a request is built, so it
    ''' must hold a number the current culture can parse. For example, "1.25" works under a culture
    ''' that uses a dot as the separator. Any other text raises an exception, and the build method
    ''' returns that exception's message.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public VendorMsg As String = ""
    ''' <summary>
    ''' Flag fields are strings. The builders pass them through QBFormatBoolean, and an empty flag
    ''' is omitted rather than sent as false.
    ''' </summary>
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public Other1 As String = ""
    Public Other2 As String = ""
    ''' <summary>
    ''' IsManuallyClosed is written only by the modify builder.
    ''' </summary>
    Public IsManuallyClosed As String = ""
    Public IsFullyReceived As String = ""
    ''' <summary>
    ''' The fifteen custom fields are loaded from the row, but no build method in this class writes
    ''' them out.
    ''' </summary>
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    ''' <summary>
    ''' ExternalGUID is written only in the add request; the modify builder skips it.
    ''' </summary>
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' SetDataFromDB stores Operation in lower case, so a column value "Add" becomes "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies each named column of dr into the field of the same name and replaces DBNull with the
    ''' empty string. dr is late bound, so it works with any object whose default property takes a
    ''' column name. Each value is converted to String implicitly, so numbers and dates take their
    ''' current-culture text form. Columns are read in a fixed sequence. If one is missing or fails
    ''' to convert, the Catch logs it, and every field after that point keeps the value it had
    ''' before the call.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' TxnID is read first so that gIDKEYUpdating is set before any later column can fail.
            If (IsDBNull(dr("TxnID"))) Then
                Me.TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If

            ' Stores the record key in the global that every error message in this class includes.
            ' Loading another order overwrites it, so messages from the other methods name the key
            ' set here most recently.
            gIDKEYUpdating = Me.TxnID

            ' Timestamps and EditSequence are copied as text. EditSequence matters later because
            ' CheckBeforeSend_ModRq rejects an update without it.
            If (IsDBNull(dr("TimeCreated"))) Then
                Me.TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If (IsDBNull(dr("TimeModified"))) Then
                Me.TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If (IsDBNull(dr("EditSequence"))) Then
                Me.EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            ' TxnNumber is loaded here, but neither builder sends it.
            If (IsDBNull(dr("TxnNumber"))) Then
                Me.TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If

            ' Each reference is loaded as two separate columns, ListID and FullName. Both may be
            ' filled, and the builders choose which one to send.
            If (IsDBNull(dr("VendorRef_ListID"))) Then
                Me.VendorRef_ListID = ""
            Else
                VendorRef_ListID = dr("VendorRef_ListID")
            End If

            If (IsDBNull(dr("VendorRef_FullName"))) Then
                Me.VendorRef_FullName = ""
            Else
                VendorRef_FullName = dr("VendorRef_FullName")
            End If

            If (IsDBNull(dr("ClassRef_ListID"))) Then
                Me.ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If (IsDBNull(dr("ClassRef_FullName"))) Then
                Me.ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If (IsDBNull(dr("InvSiteRef_ListID"))) Then
                Me.InvSiteRef_ListID = ""
            Else
                InvSiteRef_ListID = dr("InvSiteRef_ListID")
            End If

            If (IsDBNull(dr("InvSiteRef_FullName"))) Then
                Me.InvSiteRef_FullName = ""
            Else
                InvSiteRef_FullName = dr("InvSiteRef_FullName")
            End If

            ' The site location pair is loaded, but the builders send only the site reference, not
            ' the location.
            If (IsDBNull(dr("InvSiteLocRef_ListID"))) Then
                Me.InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            End If

            If (IsDBNull(dr("InvSiteLocRef_FullName"))) Then
                Me.InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            End If

            ' The ship-to entity is loaded alongside the site. When both are set, the builders
            ' send the site and drop the ship-to entity.
            If (IsDBNull(dr("ShipToEntityRef_ListID"))) Then
                Me.ShipToEntityRef_ListID = ""
            Else
                ShipToEntityRef_ListID = dr("ShipToEntityRef_ListID")
            End If

            If (IsDBNull(dr("ShipToEntityRef_FullName"))) Then
                Me.ShipToEntityRef_FullName = ""
            Else
                ShipToEntityRef_FullName = dr("ShipToEntityRef_FullName")
            End If

            If (IsDBNull(dr("TemplateRef_ListID"))) Then
                Me.TemplateRef_ListID = ""
            Else
                TemplateRef_ListID = dr("TemplateRef_ListID")
            End If

            If (IsDBNull(dr("TemplateRef_FullName"))) Then
                Me.TemplateRef_FullName = ""
            Else
                TemplateRef_FullName = dr("TemplateRef_FullName")
            End If

            If (IsDBNull(dr("TxnDate"))) Then
                Me.TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If

            If (IsDBNull(dr("RefNumber"))) Then
                Me.RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If

            ' Address parts are loaded one column each. The builders open an address aggregate
            ' only when at least one of its ten parts is non-empty.
            If (IsDBNull(dr("VendorAddress_Addr1"))) Then
                Me.VendorAddress_Addr1 = ""
            Else
                VendorAddress_Addr1 = dr("VendorAddress_Addr1")
            End If

            If (IsDBNull(dr("VendorAddress_Addr2"))) Then
                Me.VendorAddress_Addr2 = ""
            Else
                VendorAddress_Addr2 = dr("VendorAddress_Addr2")
            End If

            If (IsDBNull(dr("VendorAddress_Addr3"))) Then
                Me.VendorAddress_Addr3 = ""
            Else
                VendorAddress_Addr3 = dr("VendorAddress_Addr3")
            End If

            If (IsDBNull(dr("VendorAddress_Addr4"))) Then
                Me.VendorAddress_Addr4 = ""
            Else
                VendorAddress_Addr4 = dr("VendorAddress_Addr4")
            End If

            If (IsDBNull(dr("VendorAddress_Addr5"))) Then
                Me.VendorAddress_Addr5 = ""
            Else
                VendorAddress_Addr5 = dr("VendorAddress_Addr5")
            End If

            If (IsDBNull(dr("VendorAddress_City"))) Then
                Me.VendorAddress_City = ""
            Else
                VendorAddress_City = dr("VendorAddress_City")
            End If

            If (IsDBNull(dr("VendorAddress_State"))) Then
                Me.VendorAddress_State = ""
            Else
                VendorAddress_State = dr("VendorAddress_State")
            End If

            If (IsDBNull(dr("VendorAddress_PostalCode"))) Then
                Me.VendorAddress_PostalCode = ""
            Else
                VendorAddress_PostalCode = dr("VendorAddress_PostalCode")
            End If

            If (IsDBNull(dr("VendorAddress_Country"))) Then
                Me.VendorAddress_Country = ""
            Else
                VendorAddress_Country = dr("VendorAddress_Country")
            End If

            If (IsDBNull(dr("VendorAddress_Note"))) Then
                Me.VendorAddress_Note = ""
            Else
                VendorAddress_Note = dr("VendorAddress_Note")
            End If

            ' The ship address parts follow the same null-to-empty rule as the vendor address and
            ' are written under a separate aggregate.
            If (IsDBNull(dr("ShipAddress_Addr1"))) Then
                Me.ShipAddress_Addr1 = ""
            Else
                ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            End If

            If (IsDBNull(dr("ShipAddress_Addr2"))) Then
                Me.ShipAddress_Addr2 = ""
            Else
                ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            End If

            If (IsDBNull(dr("ShipAddress_Addr3"))) Then
                Me.ShipAddress_Addr3 = ""
            Else
                ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            End If

            If (IsDBNull(dr("ShipAddress_Addr4"))) Then
                Me.ShipAddress_Addr4 = ""
            Else
                ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            End If

            If (IsDBNull(dr("ShipAddress_Addr5"))) Then
                Me.ShipAddress_Addr5 = ""
            Else
                ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            End If

            If (IsDBNull(dr("ShipAddress_City"))) Then
                Me.ShipAddress_City = ""
            Else
                ShipAddress_City = dr("ShipAddress_City")
            End If

            If (IsDBNull(dr("ShipAddress_State"))) Then
                Me.ShipAddress_State = ""
            Else
                ShipAddress_State = dr("ShipAddress_State")
            End If

            If (IsDBNull(dr("ShipAddress_PostalCode"))) Then
                Me.ShipAddress_PostalCode = ""
            Else
                ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            End If

            If (IsDBNull(dr("ShipAddress_Country"))) Then
                Me.ShipAddress_Country = ""
            Else
                ShipAddress_Country = dr("ShipAddress_Country")
            End If

            If (IsDBNull(dr("ShipAddress_Note"))) Then
                Me.ShipAddress_Note = ""
            Else
                ShipAddress_Note = dr("ShipAddress_Note")
            End If

            If (IsDBNull(dr("TermsRef_ListID"))) Then
                Me.TermsRef_ListID = ""
            Else
                TermsRef_ListID = dr("TermsRef_ListID")
            End If

            If (IsDBNull(dr("TermsRef_FullName"))) Then
                Me.TermsRef_FullName = ""
            Else
                TermsRef_FullName = dr("TermsRef_FullName")
            End If

            ' DueDate and ExpectedDate arrive as text. If the column holds a date value, its text
            ' depends on the current culture, and QBFormatDate must be able to read that form.
            If (IsDBNull(dr("DueDate"))) Then
                Me.DueDate = ""
            Else
                DueDate = dr("DueDate")
            End If

            If (IsDBNull(dr("ExpectedDate"))) Then
                Me.ExpectedDate = ""
            Else
                ExpectedDate = dr("ExpectedDate")
            End If

            If (IsDBNull(dr("ShipMethodRef_ListID"))) Then
                Me.ShipMethodRef_ListID = ""
            Else
                ShipMethodRef_ListID = dr("ShipMethodRef_ListID")
            End If

            If (IsDBNull(dr("ShipMethodRef_FullName"))) Then
                Me.ShipMethodRef_FullName = ""
            Else
                ShipMethodRef_FullName = dr("ShipMethodRef_FullName")
            End If

            If (IsDBNull(dr("FOB"))) Then
                Me.FOB = ""
            Else
                FOB = dr("FOB")
            End If

            ' IsManuallyClosed is read here, between FOB and TotalAmount, rather than beside
            ' IsFullyReceived. The order of the columns does not affect the result unless one of
            ' them fails.
            If (IsDBNull(dr("IsManuallyClosed"))) Then
                Me.IsManuallyClosed = ""
            Else
                IsManuallyClosed = dr("IsManuallyClosed")
            End If

            ' Amounts become culture-formatted text here. For example, a decimal 12.5 becomes
            ' "12.5" under a culture with a dot separator, or "12,5" under one with a comma.
            If (IsDBNull(dr("TotalAmount"))) Then
                Me.TotalAmount = ""
            Else
                TotalAmount = dr("TotalAmount")
            End If

            If (IsDBNull(dr("CurrencyRef_ListID"))) Then
                Me.CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If

            If (IsDBNull(dr("CurrencyRef_FullName"))) Then
                Me.CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If

            ' ExchangeRate is turned into text here and parsed back with Decimal.Parse at build
            ' time. Both steps use the current culture, so the round trip holds as long as the
            ' culture does not change between loading and building.
            If (IsDBNull(dr("ExchangeRate"))) Then
                Me.ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If

            If (IsDBNull(dr("TotalAmountInHomeCurrency"))) Then
                Me.TotalAmountInHomeCurrency = ""
            Else
                TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
            End If

            If (IsDBNull(dr("Memo"))) Then
                Me.Memo = ""
            Else
                Memo = dr("Memo")
            End If

            If (IsDBNull(dr("VendorMsg"))) Then
                Me.VendorMsg = ""
            Else
                VendorMsg = dr("VendorMsg")
            End If

            ' If a flag column is Boolean, its text becomes "True" or "False", which
            ' QBFormatBoolean later receives.
            If (IsDBNull(dr("IsToBePrinted"))) Then
                Me.IsToBePrinted = ""
            Else
                IsToBePrinted = dr("IsToBePrinted")
            End If

            If (IsDBNull(dr("IsToBeEmailed"))) Then
                Me.IsToBeEmailed = ""
            Else
                IsToBeEmailed = dr("IsToBeEmailed")
            End If

            ' IsTaxIncluded is always loaded, but the builders send it only when a regional flag
            ' is set.
            If (IsDBNull(dr("IsTaxIncluded"))) Then
                Me.IsTaxIncluded = ""
            Else
                IsTaxIncluded = dr("IsTaxIncluded")
            End If

            If (IsDBNull(dr("SalesTaxCodeRef_ListID"))) Then
                Me.SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If

            If (IsDBNull(dr("SalesTaxCodeRef_FullName"))) Then
                Me.SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If

            If (IsDBNull(dr("Other1"))) Then
                Me.Other1 = ""
            Else
                Other1 = dr("Other1")
            End If

            If (IsDBNull(dr("Other2"))) Then
                Me.Other2 = ""
            Else
                Other2 = dr("Other2")
            End If

            If (IsDBNull(dr("IsFullyReceived"))) Then
                Me.IsFullyReceived = ""
            Else
                IsFullyReceived = dr("IsFullyReceived")
            End If

            ' Custom fields follow the same null-to-empty rule even though no builder here writes
            ' them.
            If (IsDBNull(dr("CustomField1"))) Then
                Me.CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If (IsDBNull(dr("CustomField2"))) Then
                Me.CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If (IsDBNull(dr("CustomField3"))) Then
                Me.CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If (IsDBNull(dr("CustomField4"))) Then
                Me.CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If (IsDBNull(dr("CustomField5"))) Then
                Me.CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If (IsDBNull(dr("CustomField6"))) Then
                Me.CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If (IsDBNull(dr("CustomField7"))) Then
                Me.CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If (IsDBNull(dr("CustomField8"))) Then
                Me.CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If (IsDBNull(dr("CustomField9"))) Then
                Me.CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If (IsDBNull(dr("CustomField10"))) Then
                Me.CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If (IsDBNull(dr("CustomField11"))) Then
                Me.CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If (IsDBNull(dr("CustomField12"))) Then
                Me.CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If (IsDBNull(dr("CustomField13"))) Then
                Me.CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If (IsDBNull(dr("CustomField14"))) Then
                Me.CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If (IsDBNull(dr("CustomField15"))) Then
                Me.CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If

            If (IsDBNull(dr("ExternalGUID"))) Then
                Me.ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If

            If (IsDBNull(dr("UserData"))) Then
                Me.UserData = ""
            Else
                UserData = dr("UserData")
            End If

            ' Operation is the last column read, so a failure in any earlier column leaves it at
            ' its previous value.
            If (IsDBNull(dr("Operation"))) Then
                Me.Operation = ""
            Else
                ' LCase normalises case, so "MOD" and "Mod" are both stored as "mod".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is logged and recorded with the current key, and nothing is rethrown, so
            ' the caller cannot tell from this Sub alone whether loading finished.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Check run before an add request; it returns the text of any problems found. It performs no
    ''' field checks, so it returns the empty string unless an exception occurs. In that case it
    ''' logs the exception and returns its message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim templateString As String = ""

            ' Assigning to the function name sets the value the function returns.
            CheckBeforeSend_AddRq = templateString

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            CheckBeforeSend_AddRq = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Gathers the update-time check messages into one string, where an empty result means nothing
    ''' was found. The header checks cover TxnID and EditSequence. After them, each line in
    ''' purchaseOrderLineRetList runs its own check. Only the presence of the two header fields is
    ''' tested, not their form.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try
            Dim templateString As String = ""

            'Mandatory fields
            'TxnID
            'Mandatory Yes
            'EditSequence
            'Mandatory Yes

            If (Me.TxnID = "") Then
                ' Messages are joined with no separator. With both fields empty, the result is the
                ' TxnID message followed directly by the EditSequence message.
                templateString = templateString + "To update a PurchaseOrder record, you have to provide a valid TxnID."
            End If
            If (Me.EditSequence = "") Then
                templateString = templateString + "To update a PurchaseOrder record, you have to provide a valid EditSequence."
            End If

            'Transaction Line validation for PurchaseOrder mod
            For Each eachTxnLine In Me.purchaseOrderLineRetList
                ' Each line's check receives the text gathered so far. The header messages are
                ' built before this loop, so they come first in the result.
                eachTxnLine.CheckBeforeSend_ModRq(templateString)
            Next

            Return templateString

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            ' On an exception, the message text itself is returned, so the caller gets a non-empty
            ' result just as it would for a failed check.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes the order's header fields as add-request content into gXmlBuilder, then the line
    ''' items, and returns the empty string on success or the exception message on failure. It opens
    ''' no enclosing aggregate of its own; only the aggregates for references and addresses are
    ''' opened and closed here. Elements come out in the order of the calls below, so a new field
    ''' must be inserted where it belongs in the output.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try

            ' myXmlBuilder is just another reference to the global builder, so everything written
            ' here follows whatever the builder already holds.
            Dim myXmlBuilder = gXmlBuilder

            ' A reference aggregate opens only when at least one of its two parts is set, so an
            ' empty VendorRef is never written. For example, ListID "A" with FullName "B" gives a
            ' VendorRef holding only ListID "A". An empty ListID with FullName "B" gives one
            ' holding only FullName "B".
            If (Me.VendorRef_ListID <> "" Or Me.VendorRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("VendorRef", "", "", "") 'VendorRef

                If (Me.VendorRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", VendorRef_ListID)
                End If

                If (Me.VendorRef_FullName <> "" And Me.VendorRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", VendorRef_FullName)
                End If

                ' Each EndAggregate sits inside the same If as its OpenAggregateOnly, which keeps
                ' opens and closes paired.
                myXmlBuilder.EndAggregate("VendorRef") 'VendorRef
            End If

            If (Me.ClassRef_ListID <> "" Or Me.ClassRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("ClassRef", "", "", "") 'ClassRef

                If (Me.ClassRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If

                If (Me.ClassRef_FullName <> "" And Me.ClassRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If

                myXmlBuilder.EndAggregate("ClassRef") 'ClassRef
            End If

            ' InventorySiteRef and ShipToEntityRef are exclusive. When either site part is set,
            ' the site is written and ShipToEntityRef is skipped even if it is filled.
            If (Me.InvSiteRef_ListID <> "" Or Me.InvSiteRef_FullName <> "") Then
                ' The element is named InventorySiteRef, while the fields use the shorter
                ' InvSiteRef prefix.
                myXmlBuilder.OpenAggregateOnly("InventorySiteRef", "", "", "") 'InvSiteRef

                If (Me.InvSiteRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", InvSiteRef_ListID)
                End If

                If (Me.InvSiteRef_FullName <> "" And Me.InvSiteRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", InvSiteRef_FullName)
                End If

                myXmlBuilder.EndAggregate("InventorySiteRef") 'InvSiteRef
            Else
                'ShipToEntityRef(if InventorySiteRef is not used)
                If (Me.ShipToEntityRef_ListID <> "" Or Me.ShipToEntityRef_FullName <> "") Then
                    myXmlBuilder.OpenAggregateOnly("ShipToEntityRef", "", "", "") 'ShipToEntityRef

                    If (Me.ShipToEntityRef_ListID <> "") Then
                        myXmlBuilder.CreateElement("ListID", ShipToEntityRef_ListID)
                    End If

                    If (Me.ShipToEntityRef_FullName <> "" And Me.ShipToEntityRef_ListID = "") Then
                        myXmlBuilder.CreateElement("FullName", ShipToEntityRef_FullName)
                    End If

                    myXmlBuilder.EndAggregate("ShipToEntityRef") 'ShipToEntityRef
                End If
            End If

            ' TemplateRef follows the ListID-first rule: FullName is written only when ListID is
            ' empty.
            If (Me.TemplateRef_ListID <> "" Or Me.TemplateRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("TemplateRef", "", "", "") 'TemplateRef

                If (Me.TemplateRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", TemplateRef_ListID)
                End If

                If (Me.TemplateRef_FullName <> "" And Me.TemplateRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", TemplateRef_FullName)
                End If

                myXmlBuilder.EndAggregate("TemplateRef") 'TemplateRef
            End If

            ' QBFormatDate is called twice, once to test the result and once to write it. Input it
            ' turns into an empty string is dropped instead of producing an empty element.
            If (Me.TxnDate <> "") Then
                If (myXmlBuilder.QBFormatDate(Me.TxnDate) <> "") Then
                    myXmlBuilder.CreateElement("TxnDate", myXmlBuilder.QBFormatDate(Me.TxnDate))
                End If
            End If

            If (Me.RefNumber <> "") Then
                myXmlBuilder.CreateElement("RefNumber", RefNumber)
            End If

            ' The address aggregate opens when any of the ten parts is set. The test lists the
            ' parts in a different order from the writes below, but only the writes decide element
            ' order: Addr1 to Addr5, City, State, PostalCode, Country, Note.
            If (Me.VendorAddress_Addr1 <> "" Or
                Me.VendorAddress_Addr2 <> "" Or
                Me.VendorAddress_Addr3 <> "" Or
                Me.VendorAddress_Addr4 <> "" Or
                Me.VendorAddress_Addr5 <> "" Or
                Me.VendorAddress_City <> "" Or
                Me.VendorAddress_Country <> "" Or
                Me.VendorAddress_Note <> "" Or
                Me.VendorAddress_PostalCode <> "" Or
                Me.VendorAddress_State <> "") Then
                myXmlBuilder.OpenAggregateOnly("VendorAddress", "", "", "") 'VendorAddress

                If (Me.VendorAddress_Addr1 <> "") Then
                    myXmlBuilder.CreateElement("Addr1", VendorAddress_Addr1)
                End If

                If (Me.VendorAddress_Addr2 <> "") Then
                    myXmlBuilder.CreateElement("Addr2", VendorAddress_Addr2)
                End If

                If (Me.VendorAddress_Addr3 <> "") Then
                    myXmlBuilder.CreateElement("Addr3", VendorAddress_Addr3)
                End If

                If (Me.VendorAddress_Addr4 <> "") Then
                    myXmlBuilder.CreateElement("Addr4", VendorAddress_Addr4)
                End If

                If (Me.VendorAddress_Addr5 <> "") Then
                    myXmlBuilder.CreateElement("Addr5", VendorAddress_Addr5)
                End If

                If (Me.VendorAddress_City <> "") Then
                    myXmlBuilder.CreateElement("City", VendorAddress_City)
                End If

                If (Me.VendorAddress_State <> "") Then
                    myXmlBuilder.CreateElement("State", VendorAddress_State)
                End If

                If (Me.VendorAddress_PostalCode <> "") Then
                    myXmlBuilder.CreateElement("PostalCode", VendorAddress_PostalCode)
                End If

                If (Me.VendorAddress_Country <> "") Then
                    myXmlBuilder.CreateElement("Country", VendorAddress_Country)
                End If

                If (Me.VendorAddress_Note <> "") Then
                    myXmlBuilder.CreateElement("Note", VendorAddress_Note)
                End If

                myXmlBuilder.EndAggregate("VendorAddress") 'VendorAddress
            End If

            ' The ship address uses the same any-part-set test and the same element order as the
            ' vendor address.
            If (Me.ShipAddress_Addr1 <> "" Or
                Me.ShipAddress_Addr2 <> "" Or
                Me.ShipAddress_Addr3 <> "" Or
                Me.ShipAddress_Addr4 <> "" Or
                Me.ShipAddress_Addr5 <> "" Or
                Me.ShipAddress_City <> "" Or
                Me.ShipAddress_Country <> "" Or
                Me.ShipAddress_Note <> "" Or
                Me.ShipAddress_PostalCode <> "" Or
                Me.ShipAddress_State <> "") Then
                myXmlBuilder.OpenAggregateOnly("ShipAddress", "", "", "") 'ShipAddress

                If (Me.ShipAddress_Addr1 <> "") Then
                    myXmlBuilder.CreateElement("Addr1", ShipAddress_Addr1)
                End If

                If (Me.ShipAddress_Addr2 <> "") Then
                    myXmlBuilder.CreateElement("Addr2", ShipAddress_Addr2)
                End If

                If (Me.ShipAddress_Addr3 <> "") Then
                    myXmlBuilder.CreateElement("Addr3", ShipAddress_Addr3)
                End If

                If (Me.ShipAddress_Addr4 <> "") Then
                    myXmlBuilder.CreateElement("Addr4", ShipAddress_Addr4)
                End If

                If (Me.ShipAddress_Addr5 <> "") Then
                    myXmlBuilder.CreateElement("Addr5", ShipAddress_Addr5)
                End If

                If (Me.ShipAddress_City <> "") Then
                    myXmlBuilder.CreateElement("City", ShipAddress_City)
                End If

                If (Me.ShipAddress_State <> "") Then
                    myXmlBuilder.CreateElement("State", ShipAddress_State)
                End If

                If (Me.ShipAddress_PostalCode <> "") Then
                    myXmlBuilder.CreateElement("PostalCode", ShipAddress_PostalCode)
                End If

                If (Me.ShipAddress_Country <> "") Then
                    myXmlBuilder.CreateElement("Country", ShipAddress_Country)
                End If

                If (Me.ShipAddress_Note <> "") Then
                    myXmlBuilder.CreateElement("Note", ShipAddress_Note)
                End If

                myXmlBuilder.EndAggregate("ShipAddress") 'ShipAddress
            End If

            ' Here FullName is written whenever it is set, even next to a ListID, unlike
            ' VendorRef, ClassRef and TemplateRef in this method.
            If (Me.TermsRef_ListID <> "" Or Me.TermsRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("TermsRef", "", "", "") 'TermsRef

                If (Me.TermsRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", TermsRef_ListID)
                End If

                If (Me.TermsRef_FullName <> "") Then
                    myXmlBuilder.CreateElement("FullName", TermsRef_FullName)
                End If

                myXmlBuilder.EndAggregate("TermsRef") 'TermsRef
            End If

            ' DueDate and ExpectedDate use the same format-then-test step as TxnDate.
            If (Me.DueDate <> "") Then
                If (myXmlBuilder.QBFormatDate(Me.DueDate) <> "") Then
                    myXmlBuilder.CreateElement("DueDate", myXmlBuilder.QBFormatDate(Me.DueDate))
                End If
            End If

            If (Me.ExpectedDate <> "") Then
                If (myXmlBuilder.QBFormatDate(Me.ExpectedDate) <> "") Then
                    myXmlBuilder.CreateElement("ExpectedDate", myXmlBuilder.QBFormatDate(Me.ExpectedDate))
                End If
            End If

            ' In the add request, ShipMethodRef writes both parts when both are set, like
            ' TermsRef.
            If (Me.ShipMethodRef_ListID <> "" Or Me.ShipMethodRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("ShipMethodRef", "", "", "") 'ShipMethodRef

                If (Me.ShipMethodRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", ShipMethodRef_ListID)
                End If

                If (Me.ShipMethodRef_FullName <> "") Then
                    myXmlBuilder.CreateElement("FullName", ShipMethodRef_FullName)
                End If

                myXmlBuilder.EndAggregate("ShipMethodRef") 'ShipMethodRef
            End If

            If (Me.FOB <> "") Then
                myXmlBuilder.CreateElement("FOB", FOB)
            End If

            If (Me.Memo <> "") Then
                myXmlBuilder.CreateElement("Memo", Memo)
            End If

            If (Me.VendorMsg <> "") Then
                myXmlBuilder.CreateElement("VendorMsg", VendorMsg)
            End If

            ' Flags are written through QBFormatBoolean, and an empty flag writes nothing.
            If (Me.IsToBePrinted <> "") Then
                myXmlBuilder.CreateElement("IsToBePrinted", myXmlBuilder.QBFormatBoolean(IsToBePrinted))
            End If

            If (Me.IsToBeEmailed <> "") Then
                myXmlBuilder.CreateElement("IsToBeEmailed", myXmlBuilder.QBFormatBoolean(IsToBeEmailed))
            End If

            ' IsTaxIncluded is sent only when one of the global flags gQBAU, gQBCA or gQBUK is
            ' set. Otherwise the loaded value is ignored.
            If (gQBAU Or gQBCA Or gQBUK) Then
                If (Me.IsTaxIncluded <> "") Then
                    myXmlBuilder.CreateElement("IsTaxIncluded", myXmlBuilder.QBFormatBoolean(IsTaxIncluded))
                End If
            End If

            ' SalesTaxCodeRef follows the ListID-first rule.
            If (Me.SalesTaxCodeRef_ListID <> "" Or Me.SalesTaxCodeRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "") 'SalesTaxCodeRef

                If (Me.SalesTaxCodeRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If

                If (Me.SalesTaxCodeRef_FullName <> "" And Me.SalesTaxCodeRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If

                myXmlBuilder.EndAggregate("SalesTaxCodeRef") 'SalesTaxCodeRef
            End If

            If (Me.Other1 <> "") Then
                myXmlBuilder.CreateElement("Other1", Other1)
            End If

            If (Me.Other2 <> "") Then
                myXmlBuilder.CreateElement("Other2", Other2)
            End If

            If (Me.ExchangeRate <> "") Then
                ' Decimal.Parse throws on text that is not a number in the current culture. The
                ' Catch below then turns that into the returned message, after the earlier
                ' elements have already been written to the builder.
                myXmlBuilder.CreateElement("ExchangeRate", myXmlBuilder.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If

            'Not in AddRq
            'TotalAmount
            'TotalAmountInHomeCurrency
            'IsFullyReceived
            'IsManuallyClosed

            If (Me.ExternalGUID <> "") Then
                ' ExternalGUID appears only in the add request.
                myXmlBuilder.CreateElement("ExternalGUID", ExternalGUID)
            End If

            ' Sorting happens just before the lines are written, and only when the global
            ' gSortRecordsBySeqNum is True. It replaces purchaseOrderLineRetList itself, so the
            ' stored order stays changed for any later call.
            If (gSortRecordsBySeqNum = True) Then
                SortPurchaseOrderLineRetBySeqNum()
            End If

            ' Each line writes its own content after all the header fields, in list order.
            For Each eachTxnLine In Me.purchaseOrderLineRetList
                eachTxnLine.BuildXml_AddRq()
            Next

            ' Clearing the local variable does not touch gXmlBuilder; the written content stays in
            ' the global builder.
            myXmlBuilder = Nothing
            Return ""

        Catch ex As Exception
            ' The log and error record use the method name BuildXmlAddRq, without the underscore.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes modify-request content into gXmlBuilder the same way BuildXml_AddRq does, but starts
    ''' with TxnID and EditSequence. It differs from the add builder in a few fields:
    ''' IsManuallyClosed is written after FOB, ExternalGUID is left out, and ShipMethodRef writes
    ''' FullName only when ListID is empty. It returns the empty string on success or the exception
    ''' message on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try

            Dim myXmlBuilder = gXmlBuilder

            ' This method does not check TxnID or EditSequence itself; an empty value is simply
            ' omitted. CheckBeforeSend_ModRq is where their absence is reported.
            If (Me.TxnID <> "") Then
                myXmlBuilder.CreateElement("TxnID", TxnID)
            End If

            If (Me.EditSequence <> "") Then
                myXmlBuilder.CreateElement("EditSequence", EditSequence)
            End If

            ' References and addresses from here down follow the same emptiness and ListID-first
            ' rules as in BuildXml_AddRq.
            If (Me.VendorRef_ListID <> "" Or Me.VendorRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("VendorRef", "", "", "") 'VendorRef

                If (Me.VendorRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", VendorRef_ListID)
                End If

                If (Me.VendorRef_FullName <> "" And Me.VendorRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", VendorRef_FullName)
                End If

                myXmlBuilder.EndAggregate("VendorRef") 'VendorRef
            End If

            If (Me.ClassRef_ListID <> "" Or Me.ClassRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("ClassRef", "", "", "") 'ClassRef

                If (Me.ClassRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If

                If (Me.ClassRef_FullName <> "" And Me.ClassRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If

                myXmlBuilder.EndAggregate("ClassRef") 'ClassRef
            End If

            ' The site and the ship-to entity stay exclusive in the modify request as well, and
            ' the site takes precedence.
            If (Me.InvSiteRef_ListID <> "" Or Me.InvSiteRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("InventorySiteRef", "", "", "") 'InvSiteRef

                If (Me.InvSiteRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", InvSiteRef_ListID)
                End If

                If (Me.InvSiteRef_FullName <> "" And Me.InvSiteRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", InvSiteRef_FullName)
                End If

                myXmlBuilder.EndAggregate("InventorySiteRef") 'InvSiteRef
            Else
                'ShipToEntityRef(if InventorySiteRef is not used)
                If (Me.ShipToEntityRef_ListID <> "" Or Me.ShipToEntityRef_FullName <> "") Then
                    myXmlBuilder.OpenAggregateOnly("ShipToEntityRef", "", "", "") 'ShipToEntityRef

                    If (Me.ShipToEntityRef_ListID <> "") Then
                        myXmlBuilder.CreateElement("ListID", ShipToEntityRef_ListID)
                    End If

                    If (Me.ShipToEntityRef_FullName <> "" And Me.ShipToEntityRef_ListID = "") Then
                        myXmlBuilder.CreateElement("FullName", ShipToEntityRef_FullName)
                    End If

                    myXmlBuilder.EndAggregate("ShipToEntityRef") 'ShipToEntityRef
                End If
            End If

            If (Me.TemplateRef_ListID <> "" Or Me.TemplateRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("TemplateRef", "", "", "") 'TemplateRef

                If (Me.TemplateRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", TemplateRef_ListID)
                End If

                If (Me.TemplateRef_FullName <> "" And Me.TemplateRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", TemplateRef_FullName)
                End If

                myXmlBuilder.EndAggregate("TemplateRef") 'TemplateRef
            End If

            ' TxnDate is written only when QBFormatDate returns a non-empty value.
            If (Me.TxnDate <> "") Then
                If (myXmlBuilder.QBFormatDate(Me.TxnDate) <> "") Then
                    myXmlBuilder.CreateElement("TxnDate", myXmlBuilder.QBFormatDate(Me.TxnDate))
                End If
            End If

            If (Me.RefNumber <> "") Then
                myXmlBuilder.CreateElement("RefNumber", RefNumber)
            End If

            If (Me.VendorAddress_Addr1 <> "" Or
                Me.VendorAddress_Addr2 <> "" Or
                Me.VendorAddress_Addr3 <> "" Or
                Me.VendorAddress_Addr4 <> "" Or
                Me.VendorAddress_Addr5 <> "" Or
                Me.VendorAddress_City <> "" Or
                Me.VendorAddress_Country <> "" Or
                Me.VendorAddress_Note <> "" Or
                Me.VendorAddress_PostalCode <> "" Or
                Me.VendorAddress_State <> "") Then
                myXmlBuilder.OpenAggregateOnly("VendorAddress", "", "", "") 'VendorAddress

                If (Me.VendorAddress_Addr1 <> "") Then
                    myXmlBuilder.CreateElement("Addr1", VendorAddress_Addr1)
                End If

                If (Me.VendorAddress_Addr2 <> "") Then
                    myXmlBuilder.CreateElement("Addr2", VendorAddress_Addr2)
                End If

                If (Me.VendorAddress_Addr3 <> "") Then
                    myXmlBuilder.CreateElement("Addr3", VendorAddress_Addr3)
                End If

                If (Me.VendorAddress_Addr4 <> "") Then
                    myXmlBuilder.CreateElement("Addr4", VendorAddress_Addr4)
                End If

                If (Me.VendorAddress_Addr5 <> "") Then
                    myXmlBuilder.CreateElement("Addr5", VendorAddress_Addr5)
                End If

                If (Me.VendorAddress_City <> "") Then
                    myXmlBuilder.CreateElement("City", VendorAddress_City)
                End If

                If (Me.VendorAddress_State <> "") Then
                    myXmlBuilder.CreateElement("State", VendorAddress_State)
                End If

                If (Me.VendorAddress_PostalCode <> "") Then
                    myXmlBuilder.CreateElement("PostalCode", VendorAddress_PostalCode)
                End If

                If (Me.VendorAddress_Country <> "") Then
                    myXmlBuilder.CreateElement("Country", VendorAddress_Country)
                End If

                If (Me.VendorAddress_Note <> "") Then
                    myXmlBuilder.CreateElement("Note", VendorAddress_Note)
                End If

                myXmlBuilder.EndAggregate("VendorAddress") 'VendorAddress
            End If

            If (Me.ShipAddress_Addr1 <> "" Or
                Me.ShipAddress_Addr2 <> "" Or
                Me.ShipAddress_Addr3 <> "" Or
                Me.ShipAddress_Addr4 <> "" Or
                Me.ShipAddress_Addr5 <> "" Or
                Me.ShipAddress_City <> "" Or
                Me.ShipAddress_Country <> "" Or
                Me.ShipAddress_Note <> "" Or
                Me.ShipAddress_PostalCode <> "" Or
                Me.ShipAddress_State <> "") Then
                myXmlBuilder.OpenAggregateOnly("ShipAddress", "", "", "") 'ShipAddress

                If (Me.ShipAddress_Addr1 <> "") Then
                    myXmlBuilder.CreateElement("Addr1", ShipAddress_Addr1)
                End If

                If (Me.ShipAddress_Addr2 <> "") Then
                    myXmlBuilder.CreateElement("Addr2", ShipAddress_Addr2)
                End If

                If (Me.ShipAddress_Addr3 <> "") Then
                    myXmlBuilder.CreateElement("Addr3", ShipAddress_Addr3)
                End If

                If (Me.ShipAddress_Addr4 <> "") Then
                    myXmlBuilder.CreateElement("Addr4", ShipAddress_Addr4)
                End If

                If (Me.ShipAddress_Addr5 <> "") Then
                    myXmlBuilder.CreateElement("Addr5", ShipAddress_Addr5)
                End If

                If (Me.ShipAddress_City <> "") Then
                    myXmlBuilder.CreateElement("City", ShipAddress_City)
                End If

                If (Me.ShipAddress_State <> "") Then
                    myXmlBuilder.CreateElement("State", ShipAddress_State)
                End If

                If (Me.ShipAddress_PostalCode <> "") Then
                    myXmlBuilder.CreateElement("PostalCode", ShipAddress_PostalCode)
                End If

                If (Me.ShipAddress_Country <> "") Then
                    myXmlBuilder.CreateElement("Country", ShipAddress_Country)
                End If

                If (Me.ShipAddress_Note <> "") Then
                    myXmlBuilder.CreateElement("Note", ShipAddress_Note)
                End If

                myXmlBuilder.EndAggregate("ShipAddress") 'ShipAddress
            End If

            ' TermsRef writes FullName even next to a ListID, as it does in the add request.
            If (Me.TermsRef_ListID <> "" Or Me.TermsRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("TermsRef", "", "", "") 'TermsRef

                If (Me.TermsRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", TermsRef_ListID)
                End If

                If (Me.TermsRef_FullName <> "") Then
                    myXmlBuilder.CreateElement("FullName", TermsRef_FullName)
                End If

                myXmlBuilder.EndAggregate("TermsRef") 'TermsRef
            End If

            If (Me.DueDate <> "") Then
                If (myXmlBuilder.QBFormatDate(Me.DueDate) <> "") Then
                    myXmlBuilder.CreateElement("DueDate", myXmlBuilder.QBFormatDate(Me.DueDate))
                End If
            End If

            If (Me.ExpectedDate <> "") Then
                If (myXmlBuilder.QBFormatDate(Me.ExpectedDate) <> "") Then
                    myXmlBuilder.CreateElement("ExpectedDate", myXmlBuilder.QBFormatDate(Me.ExpectedDate))
                End If
            End If

            ' In the modify request, ShipMethodRef follows the ListID-first rule and writes
            ' FullName only when ListID is empty.
            If (Me.ShipMethodRef_ListID <> "" Or Me.ShipMethodRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("ShipMethodRef", "", "", "") 'ShipMethodRef

                If (Me.ShipMethodRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", ShipMethodRef_ListID)
                End If

                If (Me.ShipMethodRef_FullName <> "" And Me.ShipMethodRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", ShipMethodRef_FullName)
                End If

                myXmlBuilder.EndAggregate("ShipMethodRef") 'ShipMethodRef
            End If

            If (Me.FOB <> "") Then
                myXmlBuilder.CreateElement("FOB", FOB)
            End If

            ' IsManuallyClosed is sent only in the modify request, converted by QBFormatBoolean.
            If (Me.IsManuallyClosed <> "") Then
                myXmlBuilder.CreateElement("IsManuallyClosed", myXmlBuilder.QBFormatBoolean(IsManuallyClosed))
            End If

            If (Me.Memo <> "") Then
                myXmlBuilder.CreateElement("Memo", Memo)
            End If

            If (Me.VendorMsg <> "") Then
                myXmlBuilder.CreateElement("VendorMsg", VendorMsg)
            End If

            If (Me.IsToBePrinted <> "") Then
                myXmlBuilder.CreateElement("IsToBePrinted", myXmlBuilder.QBFormatBoolean(IsToBePrinted))
            End If

            If (Me.IsToBeEmailed <> "") Then
                myXmlBuilder.CreateElement("IsToBeEmailed", myXmlBuilder.QBFormatBoolean(IsToBeEmailed))
            End If

            ' The same regional flag test as in the add request controls IsTaxIncluded.
            If (gQBAU Or gQBCA Or gQBUK) Then
                If (Me.IsTaxIncluded <> "") Then
                    myXmlBuilder.CreateElement("IsTaxIncluded", myXmlBuilder.QBFormatBoolean(IsTaxIncluded))
                End If
            End If

            If (Me.SalesTaxCodeRef_ListID <> "" Or Me.SalesTaxCodeRef_FullName <> "") Then
                myXmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "") 'SalesTaxCodeRef

                If (Me.SalesTaxCodeRef_ListID <> "") Then
                    myXmlBuilder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If

                If (Me.SalesTaxCodeRef_FullName <> "" And Me.SalesTaxCodeRef_ListID = "") Then
                    myXmlBuilder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If

                myXmlBuilder.EndAggregate("SalesTaxCodeRef") 'SalesTaxCodeRef
            End If

            If (Me.Other1 <> "") Then
                myXmlBuilder.CreateElement("Other1", Other1)
            End If

            If (Me.Other2 <> "") Then
                myXmlBuilder.CreateElement("Other2", Other2)
            End If

            If (Me.ExchangeRate <> "") Then
                ' Decimal.Parse raises on non-numeric text, and the Catch below returns that
                ' message after the earlier elements have been written.
                myXmlBuilder.CreateElement("ExchangeRate", myXmlBuilder.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If

            'Not in ModRq
            'ExternalGUID
            'TotalAmount
            'TotalAmountInHomeCurrency
            'IsFullyReceived

            If (gSortRecordsBySeqNum = True) Then
                ' The sort runs again here when the global flag is set. Running it on a list that
                ' is already sorted gives the same order.
                SortPurchaseOrderLineRetBySeqNum()
            End If

            For Each eachTxnLine In Me.purchaseOrderLineRetList
                ' Each line writes its own modify content after the header fields, in list order.
                eachTxnLine.BuildXml_ModRq()
            Next

            ' Only the local reference is cleared; gXmlBuilder keeps the written content.
            myXmlBuilder = Nothing
            Return ""

        Catch ex As Exception
            ' The error is logged with the key last set by SetDataFromDB.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Reorders purchaseOrderLineRetList by SeqNum and puts lines with SeqNum -1 or TxnLineID "-1"
    ''' after all others. OrderBy is stable, so lines with equal SeqNum keep their original relative
    ''' order. The second pass keeps the -1 lines in sorted order too. Example: SeqNums 3, -1, 1
    ''' sort to -1, 1, 3; the first pass keeps 1 and 3, and the second appends -1, giving 1, 3, -1.
    ''' </summary>
    Private Sub SortPurchaseOrderLineRetBySeqNum()

        Try
            'Assuming records are out of order in datasource
            Dim sortedList As List(Of PurchaseOrderLineRet) = New List(Of PurchaseOrderLineRet)

            ' The lambda parameter has the same name as the type, but it is just the element whose
            ' SeqNum is the sort key. ToList makes sortedList a separate list from the field.
            sortedList = purchaseOrderLineRetList.OrderBy(Function(PurchaseOrderLineRet) PurchaseOrderLineRet.SeqNum).ToList()
            ' The field gets a new, empty list that the two passes refill from sortedList. Their
            ' conditions are exact complements, so each line is added once.
            purchaseOrderLineRetList = New List(Of PurchaseOrderLineRet)

            'Add sequenced records in correct order
            For Each eachLine In sortedList
                ' A line with a real SeqNum but TxnLineID "-1" is held back for the second pass.
                ' For example, SeqNum 2 with TxnLineID "-1" ends up after SeqNum 5 with a real
                ' TxnLineID.
                If (eachLine.SeqNum <> -1 And eachLine.TxnLineID <> "-1") Then
                    purchaseOrderLineRetList.Add(eachLine)
                End If
            Next

            'Add ungrouped records
            For Each eachLine In sortedList
                ' Every line the first pass skipped is appended here, keeping the order it had in
                ' sortedList.
                If (eachLine.SeqNum = -1 Or eachLine.TxnLineID = "-1") Then
                    purchaseOrderLineRetList.Add(eachLine)
                End If
            Next


        Catch ex As Exception
            ' The error is logged but not returned. The calling build method carries on with
            ' whatever the list holds at that point.
            glog.LogEntry(gError, ex.Message & ". Method: SortPurchaseOrderLineRetBySeqNum. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "SortPurchaseOrderLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

End Class
