''' <summary>
''' Holds one estimate transaction as flat string fields. It loads them from a database row, checks
''' that an add or modify request has its required values, and writes the matching request elements
''' into the shared global gXmlBuilder. The usual path is SetDataFromDB to fill the fields, then a
''' CheckBeforeSend method whose empty result means the record may go, then the matching BuildXml
''' method, which also asks each entry of estimateLineRetList to write itself. Every method uses
''' gIDKEYUpdating, set from TxnID during loading, to tag its log entries and errors. None of them
''' rethrows: failures are logged, recorded through NewError and, in the functions, returned as the
''' message text.
''' </summary>
Public Class Estimate
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' These are the lines each build method writes after the header elements, in list order, or
    ''' after SortEstimateLineRetBySeqNum reorders them when gSortRecordsBySeqNum is set;
    ''' SetDataFromDB does not fill this list, so the caller adds the lines.
    ''' </summary>
    Public estimateLineRetList As New List(Of EstimateLineRet)
    Public estimateLineGroupRetList As New List(Of EstimateLineGroupRet)

    ''' <summary>
    ''' Every field is a string whose empty value means "not given". Loading maps database nulls to
    ''' empty, and the build methods skip any element whose value is empty, so an empty field and a
    ''' null column produce the same request.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required together with TxnID by CheckBeforeSend_ModRq, and written right after TxnID at the
    ''' head of the modify request.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' Each ListID and FullName pair is written as one aggregate in which ListID wins: FullName
    ''' appears only when ListID is empty.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public BillAddress_Addr1 As String = ""
    Public BillAddress_Addr2 As String = ""
    Public BillAddress_Addr3 As String = ""
    Public BillAddress_Addr4 As String = ""
    Public BillAddress_Addr5 As String = ""
    Public BillAddress_City As String = ""
    Public BillAddress_State As String = ""
    Public BillAddress_PostalCode As String = ""
    Public BillAddress_Country As String = ""
    Public BillAddress_Note As String = ""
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
    ''' <summary>
    ''' Flag fields such as this one, IsToBeEmailed and IsTaxIncluded are kept as text and converted
    ''' by the builder's QBFormatBoolean only when they are written.
    ''' </summary>
    Public IsActive As String = ""
    Public PONumber As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public DueDate As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    Public FOB As String = ""
    Public Subtotal As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxPercentage As String = ""
    Public SalesTaxTotal As String = ""
    Public TotalAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' When non-empty this must parse as a Decimal, or both build methods stop at the ExchangeRate
    ''' element and return the parse error's message.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public CustomerMsgRef_ListID As String = ""
    Public CustomerMsgRef_FullName As String = ""
    Public IsToBeEmailed As String = ""
    Public IsTaxIncluded As String = ""
    Public CustSalesTaxCodeRef_ListID As String = ""
    Public CustSalesTaxCodeRef_FullName As String = ""
    Public Other As String = ""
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
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored lowercased by SetDataFromDB whatever its case in the row, so a value of "Add" is held
    ''' as "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name. Because dr is late bound, any object whose
    ''' default indexer takes a column name will do, but every listed column must exist. A DBNull
    ''' column becomes an empty string, and any other value is converted to text by the implicit
    ''' assignment. If a column is missing or a value cannot convert, the exception skips the
    ''' remaining assignments: fields already copied hold the new values, the rest keep what they
    ''' had, and the error is only logged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try

            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set straight after TxnID so that a failure on any later column, here or in the other
            ' methods, is logged against this transaction; if reading TxnID itself fails, the key
            ' from the previous record is still in place.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("TemplateRef_ListID")) Then TemplateRef_ListID = "" Else TemplateRef_ListID = dr("TemplateRef_ListID")
            If IsDBNull(dr("TemplateRef_FullName")) Then TemplateRef_FullName = "" Else TemplateRef_FullName = dr("TemplateRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("BillAddress_Addr1")) Then BillAddress_Addr1 = "" Else BillAddress_Addr1 = dr("BillAddress_Addr1")
            If IsDBNull(dr("BillAddress_Addr2")) Then BillAddress_Addr2 = "" Else BillAddress_Addr2 = dr("BillAddress_Addr2")
            If IsDBNull(dr("BillAddress_Addr3")) Then BillAddress_Addr3 = "" Else BillAddress_Addr3 = dr("BillAddress_Addr3")
            If IsDBNull(dr("BillAddress_Addr4")) Then BillAddress_Addr4 = "" Else BillAddress_Addr4 = dr("BillAddress_Addr4")
            If IsDBNull(dr("BillAddress_Addr5")) Then BillAddress_Addr5 = "" Else BillAddress_Addr5 = dr("BillAddress_Addr5")
            If IsDBNull(dr("BillAddress_City")) Then BillAddress_City = "" Else BillAddress_City = dr("BillAddress_City")
            If IsDBNull(dr("BillAddress_State")) Then BillAddress_State = "" Else BillAddress_State = dr("BillAddress_State")
            If IsDBNull(dr("BillAddress_PostalCode")) Then BillAddress_PostalCode = "" Else BillAddress_PostalCode = dr("BillAddress_PostalCode")
            If IsDBNull(dr("BillAddress_Country")) Then BillAddress_Country = "" Else BillAddress_Country = dr("BillAddress_Country")
            If IsDBNull(dr("BillAddress_Note")) Then BillAddress_Note = "" Else BillAddress_Note = dr("BillAddress_Note")
            If IsDBNull(dr("ShipAddress_Addr1")) Then ShipAddress_Addr1 = "" Else ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            If IsDBNull(dr("ShipAddress_Addr2")) Then ShipAddress_Addr2 = "" Else ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            If IsDBNull(dr("ShipAddress_Addr3")) Then ShipAddress_Addr3 = "" Else ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            If IsDBNull(dr("ShipAddress_Addr4")) Then ShipAddress_Addr4 = "" Else ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            If IsDBNull(dr("ShipAddress_Addr5")) Then ShipAddress_Addr5 = "" Else ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            If IsDBNull(dr("ShipAddress_City")) Then ShipAddress_City = "" Else ShipAddress_City = dr("ShipAddress_City")
            If IsDBNull(dr("ShipAddress_State")) Then ShipAddress_State = "" Else ShipAddress_State = dr("ShipAddress_State")
            If IsDBNull(dr("ShipAddress_PostalCode")) Then ShipAddress_PostalCode = "" Else ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            If IsDBNull(dr("ShipAddress_Country")) Then ShipAddress_Country = "" Else ShipAddress_Country = dr("ShipAddress_Country")
            If IsDBNull(dr("ShipAddress_Note")) Then ShipAddress_Note = "" Else ShipAddress_Note = dr("ShipAddress_Note")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("PONumber")) Then PONumber = "" Else PONumber = dr("PONumber")
            If IsDBNull(dr("TermsRef_ListID")) Then TermsRef_ListID = "" Else TermsRef_ListID = dr("TermsRef_ListID")
            If IsDBNull(dr("TermsRef_FullName")) Then TermsRef_FullName = "" Else TermsRef_FullName = dr("TermsRef_FullName")
            If IsDBNull(dr("DueDate")) Then DueDate = "" Else DueDate = dr("DueDate")
            If IsDBNull(dr("SalesRepRef_ListID")) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            If IsDBNull(dr("SalesRepRef_FullName")) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
            If IsDBNull(dr("FOB")) Then FOB = "" Else FOB = dr("FOB")
            If IsDBNull(dr("Subtotal")) Then Subtotal = "" Else Subtotal = dr("Subtotal")
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            If IsDBNull(dr("SalesTaxPercentage")) Then SalesTaxPercentage = "" Else SalesTaxPercentage = dr("SalesTaxPercentage")
            If IsDBNull(dr("SalesTaxTotal")) Then SalesTaxTotal = "" Else SalesTaxTotal = dr("SalesTaxTotal")
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("CustomerMsgRef_ListID")) Then CustomerMsgRef_ListID = "" Else CustomerMsgRef_ListID = dr("CustomerMsgRef_ListID")
            If IsDBNull(dr("CustomerMsgRef_FullName")) Then CustomerMsgRef_FullName = "" Else CustomerMsgRef_FullName = dr("CustomerMsgRef_FullName")
            If IsDBNull(dr("IsToBeEmailed")) Then IsToBeEmailed = "" Else IsToBeEmailed = dr("IsToBeEmailed")
            If IsDBNull(dr("IsTaxIncluded")) Then IsTaxIncluded = "" Else IsTaxIncluded = dr("IsTaxIncluded")
            If IsDBNull(dr("CustSalesTaxCodeRef_ListID")) Then CustSalesTaxCodeRef_ListID = "" Else CustSalesTaxCodeRef_ListID = dr("CustSalesTaxCodeRef_ListID")
            If IsDBNull(dr("CustSalesTaxCodeRef_FullName")) Then CustSalesTaxCodeRef_FullName = "" Else CustSalesTaxCodeRef_FullName = dr("CustSalesTaxCodeRef_FullName")
            If IsDBNull(dr("Other")) Then Other = "" Else Other = dr("Other")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' LCase makes later text comparisons on Operation independent of how the row spelled
            ' it.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            ' The Sub returns nothing, so after this logging and NewError call the caller gets no
            ' signal that the load stopped part way.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Estimate: " & gIDKEYUpdating, gMyName, False)
            NewError("Estimate", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the record can be added and otherwise the text of the problem.
    ''' The only requirement is a customer, by ListID or FullName, matching the CustomerRef
    ''' aggregate that BuildXml_AddRq writes.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim sTemp As String = ""
            ' Only both empty fails; either one alone passes, for example a FullName with an empty
            ' ListID.
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then sTemp &= "To add an Estimate, you need to enter a Customer ListID or FullName."

            Return sTemp

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Estimate: " & gIDKEYUpdating, gMyName, False)
            NewError("Estimate", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned in place of a validation message, so a caller testing
            ' for an empty string treats an internal error as a failed check.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Collects every problem into one string so the caller sees all missing values at once. The
    ''' messages are joined with no separator, so an empty TxnID and an empty EditSequence give the
    ''' two sentences run together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try
            Dim sTemp As String = ""
            If TxnID = "" Then sTemp &= "To update an Estimate record, you have to provide a valid TxnID."
            If EditSequence = "" Then sTemp &= "To update an Estimate record, you have to provide a valid EditSequence."
            ' Each line receives the running message for its own modify check. Lines are checked
            ' in their current list order, before any sorting the build step may do.
            For Each EstimateLineRet In estimateLineRetList
                EstimateLineRet.CheckBeforeSend_ModRq(sTemp)
            Next
            Return sTemp

        Catch ex As Exception
            ' Same convention as the add check: log, record, and hand back the exception text as
            ' the result.
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Estimate: " & gIDKEYUpdating, gMyName, False)
            NewError("Estimate", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes the header elements of an add request into gXmlBuilder, followed by each line's add
    ''' elements, and returns an empty string on success or the exception message on failure. It
    ''' opens no enclosing element of its own, so the caller must have the request aggregate open
    ''' and must close it afterwards. Elements come out in the fixed sequence of the code below, so
    ''' moving a block changes the order in the output.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try
            With gXmlBuilder
           'if condition added for allowing default value append after first transaction
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                ' The aggregate opens only when one of the pair is filled, so no empty CustomerRef
                ' is written. With both filled, for example ListID "10" and FullName "Main", only
                ' the ListID element is written.
                .OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                .EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                .OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                .EndAggregate("ClassRef")
            End If

            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                .OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then .CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then .CreateElement("FullName", TemplateRef_FullName)
                .EndAggregate("TemplateRef")
            End If

            If TxnDate <> "" Then
                ' QBFormatDate is called twice, once to test and once to write. When it returns an
                ' empty string for a date it cannot use, TxnDate is left out rather than sent
                ' blank.
                If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

            ' The address aggregate opens when any of its ten parts is filled, and inside it each
            ' part is written only if it is filled, so a lone City yields a BillAddress holding
            ' just City.
            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                .OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then .CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then .CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then .CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then .CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then .CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then .CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then .CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then .CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then .CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then .CreateElement("Note", BillAddress_Note)
                .EndAggregate("BillAddress")
            End If

            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                .OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then .CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then .CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then .CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then .CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then .CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then .CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then .CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then .CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then .CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then .CreateElement("Note", ShipAddress_Note)
                .EndAggregate("ShipAddress")
            End If

            ' The stored text is passed through QBFormatBoolean, so the element carries the
            ' builder's boolean form rather than the raw database value.
            If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

            If PONumber <> "" Then .CreateElement("PONumber", PONumber)

            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                .OpenAggregateOnly("TermsRef", "", "", "")
                If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                If TermsRef_FullName <> "" And TermsRef_ListID = "" Then .CreateElement("FullName", TermsRef_FullName)
                .EndAggregate("TermsRef")
            End If

            If DueDate <> "" Then
                If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
            End If

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                .OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then .CreateElement("FullName", SalesRepRef_FullName)
                .EndAggregate("SalesRepRef")
            End If

            If FOB <> "" Then .CreateElement("FOB", FOB)

            ' The same ListID-over-FullName rule applies to every reference aggregate in this
            ' method, including this one.
            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                .EndAggregate("ItemSalesTaxRef")
            End If

            If Memo <> "" Then .CreateElement("Memo", Memo)

            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                .OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then .CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then .CreateElement("FullName", CustomerMsgRef_FullName)
                .EndAggregate("CustomerMsgRef")
            End If

            If IsToBeEmailed <> "" Then .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                ' IsTaxIncluded is written only when gQBAU, gQBCA or gQBUK is set; otherwise a
                ' filled value is dropped.
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                    ' The field is named CustSalesTaxCodeRef, but the element written is
                    ' CustomerSalesTaxCodeRef, so renaming one does not rename the other.
                    .OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                    If CustSalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                    If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                    .EndAggregate("CustomerSalesTaxCodeRef")
                End If

                If Other <> "" Then .CreateElement("Other", Other)

                ' Decimal.Parse uses the current culture's number format. A value it cannot read
                ' throws, and the catch returns that message; nothing here removes the elements
                ' already written for this estimate.
                If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))

                ' ExternalGUID is written only by the add request, because BuildXml_ModRq has no
                ' such element.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

                ' Sorting runs before the loop so the lines come out ordered by SeqNum. It
                ' replaces estimateLineRetList with a new list, and the loop below then reads that
                ' new list.
                If gSortRecordsBySeqNum Then SortEstimateLineRetBySeqNum()
                For Each EstimateLineRet In estimateLineRetList
                    ' Each line writes into the same shared builder, after all the header elements
                    ' and in list order.
                    EstimateLineRet.BuildXml_AddRq()
                Next
            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Estimate: " & gIDKEYUpdating, gMyName, False)
            NewError("Estimate", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' An empty string is the success value, so any text returned here tells the caller the
            ' build failed.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes a modify request the same way as BuildXml_AddRq, but it starts with TxnID and
    ''' EditSequence and asks each line for its modify elements. As in the add request, only filled
    ''' fields appear, so an empty field leaves its element out of the request.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try
            With gXmlBuilder

            ' TxnID and EditSequence lead the request but are written only when filled, which is
            ' why CheckBeforeSend_ModRq is meant to pass before this method is called.
            If TxnID <> "" Then .CreateElement("TxnID", TxnID)

            If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
            'if condition added for allowing default value append after first transaction
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                .OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                .EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                .OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                .EndAggregate("ClassRef")
            End If

            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                .OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then .CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then .CreateElement("FullName", TemplateRef_FullName)
                .EndAggregate("TemplateRef")
            End If

            If TxnDate <> "" Then
                If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)

            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                .OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then .CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then .CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then .CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then .CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then .CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then .CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then .CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then .CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then .CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then .CreateElement("Note", BillAddress_Note)
                .EndAggregate("BillAddress")
            End If

            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                .OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then .CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then .CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then .CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then .CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then .CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then .CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then .CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then .CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then .CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then .CreateElement("Note", ShipAddress_Note)
                .EndAggregate("ShipAddress")
            End If

            If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

            If PONumber <> "" Then .CreateElement("PONumber", PONumber)

            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                .OpenAggregateOnly("TermsRef", "", "", "")
                If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                If TermsRef_FullName <> "" And TermsRef_ListID = "" Then .CreateElement("FullName", TermsRef_FullName)
                .EndAggregate("TermsRef")
            End If

            If DueDate <> "" Then
                If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
            End If

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                .OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then .CreateElement("FullName", SalesRepRef_FullName)
                .EndAggregate("SalesRepRef")
            End If

            If FOB <> "" Then .CreateElement("FOB", FOB)

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                .EndAggregate("ItemSalesTaxRef")
            End If

            If Memo <> "" Then .CreateElement("Memo", Memo)

            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                .OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then .CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then .CreateElement("FullName", CustomerMsgRef_FullName)
                .EndAggregate("CustomerMsgRef")
            End If

            If IsToBeEmailed <> "" Then .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                    If CustSalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                    If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                    .EndAggregate("CustomerSalesTaxCodeRef")
                End If

                If Other <> "" Then .CreateElement("Other", Other)

                ' Parsed and formatted exactly as in the add request, with the same failure path
                ' for text that is not a number.
                If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))

                ' Lines are sorted and written as in the add request, but each uses its modify
                ' form.
                If gSortRecordsBySeqNum Then SortEstimateLineRetBySeqNum()
                For Each EstimateLineRet In estimateLineRetList
                    EstimateLineRet.BuildXml_ModRq()
                Next
            End With

                ' Success is the empty string, the same convention the check methods use.
                Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Estimate: " & gIDKEYUpdating, gMyName, False)
            NewError("Estimate", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Orders the lines by SeqNum, then moves every line whose SeqNum is -1 or whose TxnLineID is
    ''' "-1" to the end, keeping SeqNum order within each group. For example, A (SeqNum 2), B
    ''' (SeqNum -1), C (SeqNum 1, TxnLineID "-1") and D (SeqNum 0) sort to B, D, C, A. The first
    ''' pass keeps D and A, the second adds B and C, giving D, A, B, C.
    ''' </summary>
    Private Sub SortEstimateLineRetBySeqNum()

        Try

            Dim lEstimateLineRetList As List(Of EstimateLineRet)
            ' OrderBy is stable, so lines with equal SeqNum keep their original relative order.
            lEstimateLineRetList = estimateLineRetList.OrderBy(Function(EstimateLineRet) EstimateLineRet.SeqNum).ToList
            ' The field gets a new list instead of being cleared, so the sorted copy stays whole
            ' for the two passes below.
            estimateLineRetList = New List(Of EstimateLineRet)

            For Each EstimateLineRet In lEstimateLineRetList
                ' And does not short-circuit, so both tests run. This condition and the one in the
                ' second pass are exact complements, so every line is added exactly once.
                If (EstimateLineRet.SeqNum <> -1 And EstimateLineRet.TxnLineID <> "-1") Then
                    estimateLineRetList.Add(EstimateLineRet)
                End If
            Next

            For Each EstimateLineRet In lEstimateLineRetList
                ' Appends the held-back lines in their sorted order, so a line with SeqNum -1
                ' lands after all the numbered lines.
                If (EstimateLineRet.SeqNum = -1 Or EstimateLineRet.TxnLineID = "-1") Then
                    estimateLineRetList.Add(EstimateLineRet)
                End If
            Next

        Catch ex As Exception
            ' The failure is logged but not returned. The build method that called the sort still
            ' writes whatever estimateLineRetList holds at that point.
            glog.LogEntry(gError, ex.Message & ". Method: SortEstimateLineRetBySeqNum. Estimate: " & gIDKEYUpdating, gMyName, False)
            NewError("Estimate", "SortEstimateLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
End Class
