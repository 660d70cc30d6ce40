' Holds one sales order as flat text fields plus lists of line records, and turns it into request
' elements for adding or modifying that order. SetDataFromDB copies a database row into the fields
' and records the order's TxnID in the shared gIDKEYUpdating, which every method's error handler
' quotes in its glog entry and its NewError call. The CheckBeforeSend_ methods return an empty
' string when the order may be sent and otherwise the gathered messages, asking each
' SalesOrderLineRet in salesOrderLineRetList to add its own. The BuildXml_ methods append header
' elements to the shared gXmlBuilder and then let each line append its own, after
' SortSalesOrderLineRetBySeqNum reorders the lines when gSortRecordsBySeqNum is set.
Option Explicit On


''' <summary>
''' Throughout the class an empty string means a value was not supplied: fields start empty,
''' SetDataFromDB maps database nulls to empty, and both builders skip every empty field instead of
''' writing an empty element.
''' </summary>
Public Class SalesOrder

    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' Starts as an empty list, so the loops over it run zero times rather than failing.
    ''' SortSalesOrderLineRetBySeqNum assigns a new list to this field, so any code still holding
    ''' the old list object keeps the unsorted contents.
    ''' </summary>
    Public salesOrderLineRetList As New List(Of SalesOrderLineRet)
    Public salesOrderLineGroupRetList As New List(Of SalesOrderLineGroupRet)

    ''' <summary>
    ''' Written only by BuildXml_ModRq and required there by CheckBeforeSend_ModRq; SetDataFromDB
    ''' also copies it into gIDKEYUpdating so error entries name this order.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required by CheckBeforeSend_ModRq and sent only in modify requests, directly after TxnID.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    ''' <summary>
    ''' Dates stay as text here; the builders pass TxnDate, DueDate and ShipDate through
    ''' bldr.QBFormatDate and leave the element out when that returns an empty string.
    ''' </summary>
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
    Public PONumber As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public DueDate As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    Public FOB As String = ""
    Public ShipDate As String = ""
    Public ShipMethodRef_ListID As String = ""
    Public ShipMethodRef_FullName As String = ""
    ''' <summary>
    ''' Subtotal, the two sales tax totals, TotalAmount, the currency reference and
    ''' TotalAmountInHomeCurrency are filled by SetDataFromDB, but neither builder writes them into
    ''' a request.
    ''' </summary>
    Public Subtotal As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxPercentage As String = ""
    Public SalesTaxTotal As String = ""
    Public TotalAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Held as text but sent as a number: both builders run it through Decimal.Parse, so text that
    ''' does not parse as a decimal under the current culture raises an exception that ends the
    ''' build.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    ''' <summary>
    ''' Flag fields such as this one hold whatever text the database gave; the builders convert them
    ''' with bldr.QBFormatBoolean instead of sending the raw text. IsFullyInvoiced, next, is loaded
    ''' but written by neither builder.
    ''' </summary>
    Public IsManuallyClosed As String = ""
    Public IsFullyInvoiced As String = ""
    Public Memo As String = ""
    Public CustomerMsgRef_ListID As String = ""
    Public CustomerMsgRef_FullName As String = ""
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    ''' <summary>
    ''' Written only when gQBAU, gQBCA or gQBUK is set; with all three false a value here is loaded
    ''' but left out of both requests.
    ''' </summary>
    Public IsTaxIncluded As String = ""
    ''' <summary>
    ''' Sent under the element name CustomerSalesTaxCodeRef, not under the shorter prefix these two
    ''' field names use.
    ''' </summary>
    Public CustSalesTaxCodeRef_ListID As String = ""
    Public CustSalesTaxCodeRef_FullName As String = ""
    Public Other As String = ""
    ''' <summary>
    ''' The fifteen custom fields, like UserData below, are loaded by SetDataFromDB but are not
    ''' written by either builder in this class.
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
    ''' Written by BuildXml_AddRq only; a modify request built from the same object omits it.
    ''' </summary>
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored lower-cased by SetDataFromDB, so any comparison against it must use lower-case text.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name. dr is typed Object, so each dr("Name") lookup
    ''' is resolved at run time and works with any object whose default member takes a column name,
    ''' such as a DataRow. Every column named here must exist; a null becomes an empty string and
    ''' any other value is converted to text on assignment, so a numeric 12.5 is stored as "12.5"
    ''' written in the current culture's format.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = "" 
            Else
                TxnID = dr("TxnID") 
            End If
            ' Set right after TxnID so every later error message from this object carries the
            ' order's id; if reading TxnID itself fails, the handler below still reports whatever
            ' value gIDKEYUpdating held before.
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
            If IsDBNull(dr("TemplateRef_ListID")) Then
                TemplateRef_ListID = "" 
            Else
                TemplateRef_ListID = dr("TemplateRef_ListID") 
            End If
            If IsDBNull(dr("TemplateRef_FullName")) Then
                TemplateRef_FullName = "" 
            Else
                TemplateRef_FullName = dr("TemplateRef_FullName") 
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = "" 
            Else
                ' A date column arrives here as the date's text in the current culture's format,
                ' and that text is what QBFormatDate later receives when a request is built.
                TxnDate = dr("TxnDate") 
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = "" 
            Else
                RefNumber = dr("RefNumber") 
            End If
            If IsDBNull(dr("BillAddress_Addr1")) Then
                BillAddress_Addr1 = "" 
            Else
                BillAddress_Addr1 = dr("BillAddress_Addr1") 
            End If
            If IsDBNull(dr("BillAddress_Addr2")) Then
                BillAddress_Addr2 = "" 
            Else
                BillAddress_Addr2 = dr("BillAddress_Addr2") 
            End If
            If IsDBNull(dr("BillAddress_Addr3")) Then
                BillAddress_Addr3 = "" 
            Else
                BillAddress_Addr3 = dr("BillAddress_Addr3") 
            End If
            If IsDBNull(dr("BillAddress_Addr4")) Then
                BillAddress_Addr4 = "" 
            Else
                BillAddress_Addr4 = dr("BillAddress_Addr4") 
            End If
            If IsDBNull(dr("BillAddress_Addr5")) Then
                BillAddress_Addr5 = "" 
            Else
                BillAddress_Addr5 = dr("BillAddress_Addr5") 
            End If
            If IsDBNull(dr("BillAddress_City")) Then
                BillAddress_City = "" 
            Else
                BillAddress_City = dr("BillAddress_City") 
            End If
            If IsDBNull(dr("BillAddress_State")) Then
                BillAddress_State = "" 
            Else
                BillAddress_State = dr("BillAddress_State") 
            End If
            If IsDBNull(dr("BillAddress_PostalCode")) Then
                BillAddress_PostalCode = "" 
            Else
                BillAddress_PostalCode = dr("BillAddress_PostalCode") 
            End If
            If IsDBNull(dr("BillAddress_Country")) Then
                BillAddress_Country = "" 
            Else
                BillAddress_Country = dr("BillAddress_Country") 
            End If
            If IsDBNull(dr("BillAddress_Note")) Then
                BillAddress_Note = "" 
            Else
                BillAddress_Note = dr("BillAddress_Note") 
            End If
            If IsDBNull(dr("ShipAddress_Addr1")) Then
                ShipAddress_Addr1 = "" 
            Else
                ShipAddress_Addr1 = dr("ShipAddress_Addr1") 
            End If
            If IsDBNull(dr("ShipAddress_Addr2")) Then
                ShipAddress_Addr2 = "" 
            Else
                ShipAddress_Addr2 = dr("ShipAddress_Addr2") 
            End If
            If IsDBNull(dr("ShipAddress_Addr3")) Then
                ShipAddress_Addr3 = "" 
            Else
                ShipAddress_Addr3 = dr("ShipAddress_Addr3") 
            End If
            If IsDBNull(dr("ShipAddress_Addr4")) Then
                ShipAddress_Addr4 = "" 
            Else
                ShipAddress_Addr4 = dr("ShipAddress_Addr4") 
            End If
            If IsDBNull(dr("ShipAddress_Addr5")) Then
                ShipAddress_Addr5 = "" 
            Else
                ShipAddress_Addr5 = dr("ShipAddress_Addr5") 
            End If
            If IsDBNull(dr("ShipAddress_City")) Then
                ShipAddress_City = "" 
            Else
                ShipAddress_City = dr("ShipAddress_City") 
            End If
            If IsDBNull(dr("ShipAddress_State")) Then
                ShipAddress_State = "" 
            Else
                ShipAddress_State = dr("ShipAddress_State") 
            End If
            If IsDBNull(dr("ShipAddress_PostalCode")) Then
                ShipAddress_PostalCode = "" 
            Else
                ShipAddress_PostalCode = dr("ShipAddress_PostalCode") 
            End If
            If IsDBNull(dr("ShipAddress_Country")) Then
                ShipAddress_Country = "" 
            Else
                ShipAddress_Country = dr("ShipAddress_Country") 
            End If
            If IsDBNull(dr("ShipAddress_Note")) Then
                ShipAddress_Note = "" 
            Else
                ShipAddress_Note = dr("ShipAddress_Note") 
            End If
            If IsDBNull(dr("PONumber")) Then
                PONumber = "" 
            Else
                PONumber = dr("PONumber") 
            End If
            If IsDBNull(dr("TermsRef_ListID")) Then
                TermsRef_ListID = "" 
            Else
                TermsRef_ListID = dr("TermsRef_ListID") 
            End If
            If IsDBNull(dr("TermsRef_FullName")) Then
                TermsRef_FullName = "" 
            Else
                TermsRef_FullName = dr("TermsRef_FullName") 
            End If
            If IsDBNull(dr("DueDate")) Then
                DueDate = "" 
            Else
                DueDate = dr("DueDate") 
            End If
            If IsDBNull(dr("SalesRepRef_ListID")) Then
                SalesRepRef_ListID = "" 
            Else
                SalesRepRef_ListID = dr("SalesRepRef_ListID") 
            End If
            If IsDBNull(dr("SalesRepRef_FullName")) Then
                SalesRepRef_FullName = "" 
            Else
                SalesRepRef_FullName = dr("SalesRepRef_FullName") 
            End If
            If IsDBNull(dr("FOB")) Then
                FOB = "" 
            Else
                FOB = dr("FOB") 
            End If
            If IsDBNull(dr("ShipDate")) Then
                ShipDate = "" 
            Else
                ShipDate = dr("ShipDate") 
            End If
            If IsDBNull(dr("ShipMethodRef_ListID")) Then
                ShipMethodRef_ListID = "" 
            Else
                ShipMethodRef_ListID = dr("ShipMethodRef_ListID") 
            End If
            If IsDBNull(dr("ShipMethodRef_FullName")) Then
                ShipMethodRef_FullName = "" 
            Else
                ShipMethodRef_FullName = dr("ShipMethodRef_FullName") 
            End If
            If IsDBNull(dr("Subtotal")) Then
                Subtotal = "" 
            Else
                Subtotal = dr("Subtotal") 
            End If
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = "" 
            Else
                ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID") 
            End If
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = "" 
            Else
                ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName") 
            End If
            If IsDBNull(dr("SalesTaxPercentage")) Then
                SalesTaxPercentage = "" 
            Else
                SalesTaxPercentage = dr("SalesTaxPercentage") 
            End If
            If IsDBNull(dr("SalesTaxTotal")) Then
                SalesTaxTotal = "" 
            Else
                SalesTaxTotal = dr("SalesTaxTotal") 
            End If
            If IsDBNull(dr("TotalAmount")) Then
                TotalAmount = "" 
            Else
                TotalAmount = dr("TotalAmount") 
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = "" 
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID") 
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = "" 
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName") 
            End If
            If IsDBNull(dr("ExchangeRate")) Then
                ExchangeRate = "" 
            Else
                ExchangeRate = dr("ExchangeRate") 
            End If
            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then
                TotalAmountInHomeCurrency = "" 
            Else
                TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency") 
            End If
            If IsDBNull(dr("IsManuallyClosed")) Then
                IsManuallyClosed = "" 
            Else
                IsManuallyClosed = dr("IsManuallyClosed") 
            End If
            If IsDBNull(dr("IsFullyInvoiced")) Then
                IsFullyInvoiced = "" 
            Else
                IsFullyInvoiced = dr("IsFullyInvoiced") 
            End If
            If IsDBNull(dr("Memo")) Then
                Memo = "" 
            Else
                Memo = dr("Memo") 
            End If
            If IsDBNull(dr("CustomerMsgRef_ListID")) Then
                CustomerMsgRef_ListID = "" 
            Else
                CustomerMsgRef_ListID = dr("CustomerMsgRef_ListID") 
            End If
            If IsDBNull(dr("CustomerMsgRef_FullName")) Then
                CustomerMsgRef_FullName = "" 
            Else
                CustomerMsgRef_FullName = dr("CustomerMsgRef_FullName") 
            End If
            If IsDBNull(dr("IsToBePrinted")) Then
                IsToBePrinted = "" 
            Else
                IsToBePrinted = dr("IsToBePrinted") 
            End If
            If IsDBNull(dr("IsToBeEmailed")) Then
                IsToBeEmailed = "" 
            Else
                IsToBeEmailed = dr("IsToBeEmailed") 
            End If
            If IsDBNull(dr("IsTaxIncluded")) Then
                IsTaxIncluded = "" 
            Else
                IsTaxIncluded = dr("IsTaxIncluded") 
            End If
            If IsDBNull(dr("CustSalesTaxCodeRef_ListID")) Then
                CustSalesTaxCodeRef_ListID = "" 
            Else
                CustSalesTaxCodeRef_ListID = dr("CustSalesTaxCodeRef_ListID") 
            End If
            If IsDBNull(dr("CustSalesTaxCodeRef_FullName")) Then
                CustSalesTaxCodeRef_FullName = "" 
            Else
                CustSalesTaxCodeRef_FullName = dr("CustSalesTaxCodeRef_FullName") 
            End If
            If IsDBNull(dr("Other")) Then
                Other = "" 
            Else
                Other = dr("Other") 
            End If
            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = "" 
            Else
                CustomField1 = dr("CustomField1") 
            End If
            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = "" 
            Else
                CustomField2 = dr("CustomField2") 
            End If
            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = "" 
            Else
                CustomField3 = dr("CustomField3") 
            End If
            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = "" 
            Else
                CustomField4 = dr("CustomField4") 
            End If
            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = "" 
            Else
                CustomField5 = dr("CustomField5") 
            End If
            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = "" 
            Else
                CustomField6 = dr("CustomField6") 
            End If
            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = "" 
            Else
                CustomField7 = dr("CustomField7") 
            End If
            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = "" 
            Else
                CustomField8 = dr("CustomField8") 
            End If
            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = "" 
            Else
                CustomField9 = dr("CustomField9") 
            End If
            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = "" 
            Else
                CustomField10 = dr("CustomField10") 
            End If
            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = "" 
            Else
                CustomField11 = dr("CustomField11") 
            End If
            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = "" 
            Else
                CustomField12 = dr("CustomField12") 
            End If
            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = "" 
            Else
                CustomField13 = dr("CustomField13") 
            End If
            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = "" 
            Else
                CustomField14 = dr("CustomField14") 
            End If
            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = "" 
            Else
                CustomField15 = dr("CustomField15") 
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
                ' LCase normalises only this field: a column value of "Add" or "ADD" is stored as
                ' "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' A missing column or a failed conversion jumps here and stops the copy: fields read
            ' before the failure hold the new row's values while later ones keep their previous
            ' contents. Being a Sub, it gives the caller no return value; the failure is only
            ' logged and recorded through NewError.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. SalesOrder: " + gIDKEYUpdating, gMyName, False)
            NewError("SalesOrder", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the order may be sent as an add request, otherwise the
    ''' collected messages. The header rule is that a customer must be given by ListID or FullName;
    ''' each line in salesOrderLineRetList then applies its own add rules to the same string.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            ' Either the final assignment or the Catch block replaces this default, so callers
            ' should treat any non-empty result as a failure, whether it is a rule message or an
            ' exception message.
            CheckBeforeSend_AddRq = ""
            Dim ErrorString As String = ""

            '=====================================================
            'Mandatory fields
            '---------------------------------------------------
            'CustomerRef
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then ErrorString &= "To add a SalesOrder, you need to enter a Customer ListID or FullName."

            ' Each line item's check is handed ErrorString so its messages are gathered into the
            ' same result.
            If salesOrderLineRetList.Count > 0 Then
                ' The same ErrorString goes to every line, so messages accumulate in line order;
                ' the Count guard above only skips a loop that would run zero times on an empty
                ' list anyway.
                For Each li1 As SalesOrderLineRet In salesOrderLineRetList
                    li1.CheckBeforeSend_AddRq(ErrorString)
                Next
            End If

            ' Messages are joined with no separator. With no customer and two lines that each add
            ' one message, the result is three sentences run together, the customer message first.
            CheckBeforeSend_AddRq = ErrorString

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. SalesOrder: " + gIDKEYUpdating, gMyName, False)
            NewError("SalesOrder", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception's message is returned in place of the rule messages, so the return
            ' value alone does not show which kind of failure occurred.
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Checks a modify request: TxnID and EditSequence must both be present, and each line adds its
    ''' own modify rules. Unlike the add check, no customer is required, and BuildXml_ModRq writes
    ''' only the fields that are filled.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            CheckBeforeSend_ModRq = ""
            Dim ErrorString As String = ""

            If TxnID = "" Then ErrorString &= "To update a SalesOrder record, you have to provide a valid TxnID."
            ' The two tests are independent; with both values empty the result is the TxnID
            ' message immediately followed by the EditSequence message, with no space between
            ' them.
            If EditSequence = "" Then ErrorString &= "To update a SalesOrder record, you have to provide a valid EditSequence."

            '    This loop to check Mandatory fields for empty only in Modified Item lines
            For Each li1 As SalesOrderLineRet In salesOrderLineRetList
                ' No Count guard is needed: an empty list makes the loop run zero times and the
                ' result depends only on the two header checks above.
                li1.CheckBeforeSend_ModRq(ErrorString)
            Next

            CheckBeforeSend_ModRq = ErrorString

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. SalesOrder: " + gIDKEYUpdating, gMyName, False)
            NewError("SalesOrder", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            CheckBeforeSend_ModRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends the header elements of an add request to gXmlBuilder, then the elements of each
    ''' line. It opens no enclosing element of its own, so the element holding these children must
    ''' already be open on the builder, and closing it is left to the caller. Elements appear in the
    ''' output in the order of the calls below, so a new field must be inserted at its matching
    ''' position. Returns an empty string on success, the exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' The builder is shared global state; everything written here lands in whatever
            ' document gXmlBuilder is currently assembling.
            Dim bldr As XMLBLDR = gXmlBuilder

            ' Rule used for every ...Ref aggregate: it is written when either id or name is set,
            ' and ListID wins over FullName. With ListID "A1" and FullName "Main" only ListID A1
            ' is written; with ListID empty and FullName "Main" only FullName Main is written.
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                bldr.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then bldr.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then bldr.CreateElement("FullName", CustomerRef_FullName)
                bldr.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                bldr.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then bldr.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then bldr.CreateElement("FullName", ClassRef_FullName)
                bldr.EndAggregate("ClassRef")
            End If

            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                bldr.OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then bldr.CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then bldr.CreateElement("FullName", TemplateRef_FullName)
                bldr.EndAggregate("TemplateRef")
            End If

            ' QBFormatDate is called twice, once to test and once to write; a date for which it
            ' returns an empty string is dropped without any error or message.
            If TxnDate <> "" Then If bldr.QBFormatDate(TxnDate) <> "" Then bldr.CreateElement("TxnDate", bldr.QBFormatDate(TxnDate))

            If RefNumber <> "" Then bldr.CreateElement("RefNumber", RefNumber)

            ' The aggregate is opened only if at least one of its ten parts is filled, so an empty
            ' address writes nothing rather than an empty BillAddress element; inside, each part
            ' is written only when filled, in the order Addr1 to Addr5, City, State, PostalCode,
            ' Country, Note.
            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                bldr.OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then bldr.CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then bldr.CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then bldr.CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then bldr.CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then bldr.CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then bldr.CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then bldr.CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then bldr.CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then bldr.CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then bldr.CreateElement("Note", BillAddress_Note)
                bldr.EndAggregate("BillAddress")
            End If

            ' Same rule as BillAddress: nothing is written for a ship address whose ten parts are
            ' all empty.
            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                bldr.OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then bldr.CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then bldr.CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then bldr.CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then bldr.CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then bldr.CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then bldr.CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then bldr.CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then bldr.CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then bldr.CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then bldr.CreateElement("Note", ShipAddress_Note)
                bldr.EndAggregate("ShipAddress")
            End If

            If PONumber <> "" Then bldr.CreateElement("PONumber", PONumber)

            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                bldr.OpenAggregateOnly("TermsRef", "", "", "")
                If TermsRef_ListID <> "" Then bldr.CreateElement("ListID", TermsRef_ListID)
                If TermsRef_FullName <> "" And TermsRef_ListID = "" Then bldr.CreateElement("FullName", TermsRef_FullName)
                bldr.EndAggregate("TermsRef")
            End If

            If DueDate <> "" Then If bldr.QBFormatDate(DueDate) <> "" Then bldr.CreateElement("DueDate", bldr.QBFormatDate(DueDate))

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                bldr.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then bldr.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then bldr.CreateElement("FullName", SalesRepRef_FullName)
                bldr.EndAggregate("SalesRepRef")
            End If

            If FOB <> "" Then bldr.CreateElement("FOB", FOB)

            If ShipDate <> "" Then If bldr.QBFormatDate(ShipDate) <> "" Then bldr.CreateElement("ShipDate", bldr.QBFormatDate(ShipDate))

            If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                bldr.OpenAggregateOnly("ShipMethodRef", "", "", "")
                If ShipMethodRef_ListID <> "" Then bldr.CreateElement("ListID", ShipMethodRef_ListID)
                If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then bldr.CreateElement("FullName", ShipMethodRef_FullName)
                bldr.EndAggregate("ShipMethodRef")
            End If

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                bldr.OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then bldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then bldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                bldr.EndAggregate("ItemSalesTaxRef")
            End If

            ' Flags are written only when non-empty and then in the form QBFormatBoolean returns,
            ' so an empty flag produces no element at all rather than a false value.
            If IsManuallyClosed <> "" Then bldr.CreateElement("IsManuallyClosed", bldr.QBFormatBoolean(IsManuallyClosed))

            If Memo <> "" Then bldr.CreateElement("Memo", Memo)

            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                bldr.OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then bldr.CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then bldr.CreateElement("FullName", CustomerMsgRef_FullName)
                bldr.EndAggregate("CustomerMsgRef")
            End If

            If IsToBePrinted <> "" Then bldr.CreateElement("IsToBePrinted", bldr.QBFormatBoolean(IsToBePrinted))

            If IsToBeEmailed <> "" Then bldr.CreateElement("IsToBeEmailed", bldr.QBFormatBoolean(IsToBeEmailed))

            ' The country flags gate the element: with gQBAU, gQBCA and gQBUK all false,
            ' IsTaxIncluded is never written, whatever its value.
            If gQBAU Or gQBCA Or gQBUK Then If IsTaxIncluded <> "" Then bldr.CreateElement("IsTaxIncluded", bldr.QBFormatBoolean(IsTaxIncluded))

            If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                ' The aggregate name differs from the field prefix; the element must stay
                ' CustomerSalesTaxCodeRef even though the fields are named CustSalesTaxCodeRef.
                bldr.OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                If CustSalesTaxCodeRef_ListID <> "" Then bldr.CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then bldr.CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                bldr.EndAggregate("CustomerSalesTaxCodeRef")
            End If

            If Other <> "" Then bldr.CreateElement("Other", Other)

            ' Decimal.Parse follows the current culture: "1.25" parses as 1.25 where the decimal
            ' separator is a period, while text such as "abc" throws, which ends the build in the
            ' Catch block and returns the exception message. Header elements written before the
            ' failure stay in gXmlBuilder.
            If ExchangeRate <> "" Then bldr.CreateElement("ExchangeRate", bldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

            ' ExternalGUID is the last header element and is written in add requests only.
            If ExternalGUID <> "" Then bldr.CreateElement("ExternalGUID", ExternalGUID)

            ' Sorting changes salesOrderLineRetList itself, not just the output order, so the
            ' object keeps the sorted order after the build.
            If gSortRecordsBySeqNum Then SortSalesOrderLineRetBySeqNum()
            If salesOrderLineRetList.Count > 0 Then
                For Each li1 As SalesOrderLineRet In salesOrderLineRetList
                    ' Each line appends its own elements to the same shared builder, so lines
                    ' follow all header elements in list order.
                    li1.BuildXml_AddRq()
                Next
            End If

            ' Clearing the local reference leaves gXmlBuilder and what has been written to it
            ' unchanged.
            bldr = Nothing

            ' An empty string signals success; the XML itself is read from gXmlBuilder, not from
            ' this return value.
            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. SalesOrder: " + gIDKEYUpdating, gMyName, False)
            NewError("SalesOrder", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' The method name logged here is BuildXmlAddRq, without the underscore, so log
            ' searches for this method need that spelling.
            BuildXml_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds the modify counterpart of BuildXml_AddRq with the same field order, reference and
    ''' date rules and the same need for an already open enclosing element, except that TxnID and
    ''' EditSequence come first and ExternalGUID is not written. Only filled fields produce
    ''' elements, so a field left empty here is not mentioned in the request at all.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim bldr As XMLBLDR = gXmlBuilder

            ' TxnID and EditSequence are written only when filled; this method builds the request
            ' without them if they are empty, and only CheckBeforeSend_ModRq reports them as
            ' missing.
            If TxnID <> "" Then bldr.CreateElement("TxnID", TxnID)

            If EditSequence <> "" Then bldr.CreateElement("EditSequence", EditSequence)

            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                bldr.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then bldr.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then bldr.CreateElement("FullName", CustomerRef_FullName)
                bldr.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                bldr.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then bldr.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then bldr.CreateElement("FullName", ClassRef_FullName)
                bldr.EndAggregate("ClassRef")
            End If

            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                bldr.OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then bldr.CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then bldr.CreateElement("FullName", TemplateRef_FullName)
                bldr.EndAggregate("TemplateRef")
            End If

            If TxnDate <> "" Then If bldr.QBFormatDate(TxnDate) <> "" Then bldr.CreateElement("TxnDate", bldr.QBFormatDate(TxnDate))

            If RefNumber <> "" Then bldr.CreateElement("RefNumber", RefNumber)

            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                bldr.OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then bldr.CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then bldr.CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then bldr.CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then bldr.CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then bldr.CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then bldr.CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then bldr.CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then bldr.CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then bldr.CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then bldr.CreateElement("Note", BillAddress_Note)
                bldr.EndAggregate("BillAddress")
            End If

            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                bldr.OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then bldr.CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then bldr.CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then bldr.CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then bldr.CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then bldr.CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then bldr.CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then bldr.CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then bldr.CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then bldr.CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then bldr.CreateElement("Note", ShipAddress_Note)
                bldr.EndAggregate("ShipAddress")
            End If

            If PONumber <> "" Then bldr.CreateElement("PONumber", PONumber)

            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                bldr.OpenAggregateOnly("TermsRef", "", "", "")
                If TermsRef_ListID <> "" Then bldr.CreateElement("ListID", TermsRef_ListID)
                If TermsRef_FullName <> "" And TermsRef_ListID = "" Then bldr.CreateElement("FullName", TermsRef_FullName)
                bldr.EndAggregate("TermsRef")
            End If

            If DueDate <> "" Then If bldr.QBFormatDate(DueDate) <> "" Then bldr.CreateElement("DueDate", bldr.QBFormatDate(DueDate))

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                bldr.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then bldr.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then bldr.CreateElement("FullName", SalesRepRef_FullName)
                bldr.EndAggregate("SalesRepRef")
            End If

            If FOB <> "" Then bldr.CreateElement("FOB", FOB)

            If ShipDate <> "" Then If bldr.QBFormatDate(ShipDate) <> "" Then bldr.CreateElement("ShipDate", bldr.QBFormatDate(ShipDate))

            If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                bldr.OpenAggregateOnly("ShipMethodRef", "", "", "")
                If ShipMethodRef_ListID <> "" Then bldr.CreateElement("ListID", ShipMethodRef_ListID)
                If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then bldr.CreateElement("FullName", ShipMethodRef_FullName)
                bldr.EndAggregate("ShipMethodRef")
            End If

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                bldr.OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then bldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then bldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                bldr.EndAggregate("ItemSalesTaxRef")
            End If

            If IsManuallyClosed <> "" Then bldr.CreateElement("IsManuallyClosed", bldr.QBFormatBoolean(IsManuallyClosed))

            If Memo <> "" Then bldr.CreateElement("Memo", Memo)

            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                bldr.OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then bldr.CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then bldr.CreateElement("FullName", CustomerMsgRef_FullName)
                bldr.EndAggregate("CustomerMsgRef")
            End If

            If IsToBePrinted <> "" Then bldr.CreateElement("IsToBePrinted", bldr.QBFormatBoolean(IsToBePrinted))

            If IsToBeEmailed <> "" Then bldr.CreateElement("IsToBeEmailed", bldr.QBFormatBoolean(IsToBeEmailed))

            ' As in the add request, IsTaxIncluded needs one of the country flags as well as a
            ' value.
            If gQBAU Or gQBCA Or gQBUK Then If IsTaxIncluded <> "" Then bldr.CreateElement("IsTaxIncluded", bldr.QBFormatBoolean(IsTaxIncluded))

            If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                bldr.OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                If CustSalesTaxCodeRef_ListID <> "" Then bldr.CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then bldr.CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                bldr.EndAggregate("CustomerSalesTaxCodeRef")
            End If

            If Other <> "" Then bldr.CreateElement("Other", Other)

            ' The same culture-dependent Decimal.Parse as in the add builder; a value that does
            ' not parse aborts the build after the header elements before it were already written.
            If ExchangeRate <> "" Then bldr.CreateElement("ExchangeRate", bldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

            ' The optional sort runs before any line is written and leaves salesOrderLineRetList
            ' in sorted order afterwards.
            If gSortRecordsBySeqNum Then SortSalesOrderLineRetBySeqNum()
            For Each li1 As SalesOrderLineRet In salesOrderLineRetList
                ' Each line writes its own modify elements; with an empty list nothing follows the
                ' header elements.
                li1.BuildXml_ModRq()
            Next

            bldr = Nothing

            BuildXml_ModRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. SalesOrder: " + gIDKEYUpdating, gMyName, False)
            NewError("SalesOrder", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            BuildXml_ModRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reorders salesOrderLineRetList by SeqNum and moves every line whose SeqNum is -1 or whose
    ''' TxnLineID is "-1" to the end. Example: A (SeqNum 3), B (SeqNum -1), C (SeqNum 1, TxnLineID
    ''' "-1") and D (SeqNum 2) sort to B, C, D, A; the first pass keeps D and A, the second appends
    ''' B and C, giving D, A, B, C.
    ''' </summary>
    Private Sub SortSalesOrderLineRetBySeqNum()
        Dim List1 As List(Of SalesOrderLineRet)
        Try
            List1 = New List(Of SalesOrderLineRet)
            ' Order By is a stable sort, so lines with equal SeqNum keep their original relative
            ' order.
            List1 = (From Trans In salesOrderLineRetList Order By Trans.SeqNum).ToList

            ' A new list is assigned rather than clearing the old one, so the two passes below
            ' rebuild the field from List1 while any other holder of the previous list object
            ' keeps the unsorted contents.
            salesOrderLineRetList = New List(Of SalesOrderLineRet)
            For Each li1 As SalesOrderLineRet In List1
                ' The two conditions are exact opposites, so every line goes into exactly one pass
                ' and none is lost or duplicated; changing one condition without the other would
                ' break that.
                If li1.SeqNum <> -1 And li1.TxnLineID <> "-1" Then
                    salesOrderLineRetList.Add(li1)
                End If
            Next
            For Each li1 As SalesOrderLineRet In List1
                ' Lines carrying the -1 marker in either field are appended after all others,
                ' still in SeqNum order among themselves.
                If li1.SeqNum = -1 Or li1.TxnLineID = "-1" Then
                    salesOrderLineRetList.Add(li1)
                End If
            Next

        Catch ex As Exception
            ' The exception is logged and swallowed, so the calling builder goes on to write the
            ' lines in whatever order salesOrderLineRetList holds at that point.
            glog.LogEntry(gError, ex.Message + ". Method: SortSalesOrderLineRetBySeqNum. SalesOrder: " + gIDKEYUpdating, gMyName, False)
            NewError("SalesOrder", "SortSalesOrderLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
