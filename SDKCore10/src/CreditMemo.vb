''' <summary>
''' A Credit Memo.
''' </summary>
''' <remarks>
'''  ItemGroup is NOT allowed for a Credit Memo
''' </remarks>
Public Class CreditMemo

    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' Holds the memo's detail lines, filled by the caller. CheckBeforeSend_AddRq and both BuildXml
    ''' methods walk it in list order. SortCreditMemoLineRetBySeqNum can replace this field with a
    ''' new, reordered list, so a caller that kept a reference to the old list object will not see
    ''' the new order.
    ''' </summary>
    Public creditMemoLineRetList As New List(Of CreditMemoLineRet)
    Public creditMemoLineGroupRetList As New List(Of CreditMemoLineGroupRet)   'Not allowed for credit memo

    ''' <summary>
    ''' Every scalar field is text and starts as an empty string, which is the only marker for "not
    ''' set". Both BuildXml methods test each field against "" and emit nothing for an empty one,
    ''' and SetDataFromDB turns database NULLs into "" to match. TxnID is also checked by
    ''' CheckBeforeSend_ModRq and written first in the modify request.
    ''' </summary>
    Public TxnID As String = ""
    ''' <summary>
    ''' TimeCreated, TimeModified and TxnNumber are filled by SetDataFromDB, but neither BuildXml
    ''' method sends them.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Must be non-empty for CheckBeforeSend_ModRq to pass. It is written only in the modify
    ''' request, directly after TxnID, and is not part of the add request.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' This is a reference pair. The BuildXml methods write ListID when it is set and fall back to
    ''' FullName only when ListID is empty, so filling both sends just the ListID. The same rule
    ''' holds for every _ListID/_FullName pair below. For an add, at least one of the two customer
    ''' fields must be non-empty.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    ''' <summary>
    ''' Dates stay as text here. At build time they pass through QBFormatDate on the shared builder,
    ''' and when that call returns "" the element is left out without any error. DueDate and
    ''' ShipDate are handled the same way.
    ''' </summary>
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    ''' <summary>
    ''' The address parts are sent inside one BillAddress aggregate, which is opened only if at
    ''' least one part is non-empty. The ShipAddress fields below follow the same scheme.
    ''' </summary>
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
    ''' Flag fields hold text and are converted by QBFormatBoolean when sent. An empty value means
    ''' no element is written for that flag.
    ''' </summary>
    Public IsPending As String = ""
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
    ''' Subtotal, SalesTaxPercentage, SalesTaxTotal, TotalAmount, CreditRemaining and
    ''' CreditRemainingInHomeCurrency are loaded by SetDataFromDB. Neither BuildXml method writes
    ''' them, so changing them has no effect on any request built here.
    ''' </summary>
    Public Subtotal As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxPercentage As String = ""
    Public SalesTaxTotal As String = ""
    Public TotalAmount As String = ""
    Public CreditRemaining As String = ""
    ''' <summary>
    ''' The CurrencyRef fields are loaded, but neither request writes a CurrencyRef; ExchangeRate is
    ''' the only currency value that is sent.
    ''' </summary>
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Parsed with Decimal.Parse under the current culture when a request is built. Text that is
    ''' not a number makes the parse throw, and the BuildXml method then returns the exception
    ''' message instead of "".
    ''' </summary>
    Public ExchangeRate As String = ""
    Public CreditRemainingInHomeCurrency As String = ""
    Public Memo As String = ""
    Public CustomerMsgRef_ListID As String = ""
    Public CustomerMsgRef_FullName As String = ""
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    ''' <summary>
    ''' Written to a request only when one of the globals gQBAU, gQBCA or gQBUK is true; otherwise
    ''' it is ignored even when set.
    ''' </summary>
    Public IsTaxIncluded As String = ""
    ''' <summary>
    ''' The fields use the prefix CustSalesTaxCodeRef, but both BuildXml methods emit the aggregate
    ''' under the element name CustomerSalesTaxCodeRef.
    ''' </summary>
    Public CustSalesTaxCodeRef_ListID As String = ""
    Public CustSalesTaxCodeRef_FullName As String = ""
    Public Other As String = ""
    ''' <summary>
    ''' Loaded by SetDataFromDB like every other column. The custom fields and UserData are not
    ''' written by either BuildXml method.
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
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Holds the row's operation code in lower case after SetDataFromDB. Nothing in this class
    ''' branches on it, so choosing between the add and modify paths is left to the caller.
    ''' </summary>
    Public Operation As String = ""


    ''' <summary>
    ''' Set data from DB
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        ' Copies one database row into the fields, column by column, inside a single Try block.
        ' The row is passed as Object and indexed by column name with late binding, so a missing
        ' column or a value that will not convert raises at run time. The first failure stops the
        ' copy. Fields set before it keep their new values, later fields keep what they held, and
        ' the error is logged rather than thrown. The caller therefore cannot tell from the call
        ' that the copy was partial.
        Try
            ' Every column uses the same pattern. A DB NULL becomes "", which matches the field
            ' default and is treated as absent when requests are built. Any other value is turned
            ' into a String by Visual Basic's implicit conversion.
            If IsDBNull(dr("TxnID")) Then
                Me.TxnID = ""
            Else
                ' A non-string column value is stored as its text form by the implicit conversion.
                ' A value that cannot be converted raises here and ends the copy before any other
                ' field is touched.
                Me.TxnID = dr("TxnID")
            End If
            ' Stores the key in the shared global straight away, so every later error message from
            ' this class names this record. Because the value is global, it holds whichever record
            ' was loaded last. Errors raised later by the other methods of an earlier-loaded
            ' instance will report the newer key.
            gIDKEYUpdating = Me.TxnID

            If IsDBNull(dr("TimeCreated")) Then
                Me.TimeCreated = ""
            Else
                Me.TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) Then
                Me.TimeModified = ""
            Else
                Me.TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                Me.EditSequence = ""
            Else
                Me.EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("TxnNumber")) Then
                Me.TxnNumber = ""
            Else
                Me.TxnNumber = dr("TxnNumber")
            End If

            If IsDBNull(dr("CustomerRef_ListID")) Then
                Me.CustomerRef_ListID = ""
            Else
                Me.CustomerRef_ListID = dr("CustomerRef_ListID")
            End If

            If IsDBNull(dr("CustomerRef_FullName")) Then
                Me.CustomerRef_FullName = ""
            Else
                Me.CustomerRef_FullName = dr("CustomerRef_FullName")
            End If

            If IsDBNull(dr("ClassRef_ListID")) Then
                Me.ClassRef_ListID = ""
            Else
                Me.ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If IsDBNull(dr("ClassRef_FullName")) Then
                Me.ClassRef_FullName = ""
            Else
                Me.ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If IsDBNull(dr("ARAccountRef_ListID")) Then
                Me.ARAccountRef_ListID = ""
            Else
                Me.ARAccountRef_ListID = dr("ARAccountRef_ListID")
            End If

            If IsDBNull(dr("ARAccountRef_FullName")) Then
                Me.ARAccountRef_FullName = ""
            Else
                Me.ARAccountRef_FullName = dr("ARAccountRef_FullName")
            End If

            If IsDBNull(dr("TemplateRef_ListID")) Then
                Me.TemplateRef_ListID = ""
            Else
                Me.TemplateRef_ListID = dr("TemplateRef_ListID")
            End If

            If IsDBNull(dr("TemplateRef_FullName")) Then
                Me.TemplateRef_FullName = ""
            Else
                Me.TemplateRef_FullName = dr("TemplateRef_FullName")
            End If

            If IsDBNull(dr("TxnDate")) Then
                Me.TxnDate = ""
            Else
                ' A date column arrives here as text produced by the implicit conversion, so its
                ' layout follows the current culture. QBFormatDate later has to read that text
                ' back when a request is built.
                Me.TxnDate = dr("TxnDate")
            End If

            If IsDBNull(dr("RefNumber")) Then
                Me.RefNumber = ""
            Else
                Me.RefNumber = dr("RefNumber")
            End If

            If IsDBNull(dr("BillAddress_Addr1")) Then
                Me.BillAddress_Addr1 = ""
            Else
                Me.BillAddress_Addr1 = dr("BillAddress_Addr1")
            End If

            If IsDBNull(dr("BillAddress_Addr2")) Then
                Me.BillAddress_Addr2 = ""
            Else
                Me.BillAddress_Addr2 = dr("BillAddress_Addr2")
            End If

            If IsDBNull(dr("BillAddress_Addr3")) Then
                Me.BillAddress_Addr3 = ""
            Else
                Me.BillAddress_Addr3 = dr("BillAddress_Addr3")
            End If

            If IsDBNull(dr("BillAddress_Addr4")) Then
                Me.BillAddress_Addr4 = ""
            Else
                Me.BillAddress_Addr4 = dr("BillAddress_Addr4")
            End If

            If IsDBNull(dr("BillAddress_Addr5")) Then
                Me.BillAddress_Addr5 = ""
            Else
                Me.BillAddress_Addr5 = dr("BillAddress_Addr5")
            End If

            If IsDBNull(dr("BillAddress_City")) Then
                Me.BillAddress_City = ""
            Else
                Me.BillAddress_City = dr("BillAddress_City")
            End If

            If IsDBNull(dr("BillAddress_State")) Then
                Me.BillAddress_State = ""
            Else
                Me.BillAddress_State = dr("BillAddress_State")
            End If

            If IsDBNull(dr("BillAddress_PostalCode")) Then
                Me.BillAddress_PostalCode = ""
            Else
                Me.BillAddress_PostalCode = dr("BillAddress_PostalCode")
            End If

            If IsDBNull(dr("BillAddress_Country")) Then
                Me.BillAddress_Country = ""
            Else
                Me.BillAddress_Country = dr("BillAddress_Country")
            End If

            If IsDBNull(dr("BillAddress_Note")) Then
                Me.BillAddress_Note = ""
            Else
                Me.BillAddress_Note = dr("BillAddress_Note")
            End If

            If IsDBNull(dr("ShipAddress_Addr1")) Then
                Me.ShipAddress_Addr1 = ""
            Else
                Me.ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            End If

            If IsDBNull(dr("ShipAddress_Addr2")) Then
                Me.ShipAddress_Addr2 = ""
            Else
                Me.ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            End If

            If IsDBNull(dr("ShipAddress_Addr3")) Then
                Me.ShipAddress_Addr3 = ""
            Else
                Me.ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            End If

            If IsDBNull(dr("ShipAddress_Addr4")) Then
                Me.ShipAddress_Addr4 = ""
            Else
                Me.ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            End If

            If IsDBNull(dr("ShipAddress_Addr5")) Then
                Me.ShipAddress_Addr5 = ""
            Else
                Me.ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            End If

            If IsDBNull(dr("ShipAddress_City")) Then
                Me.ShipAddress_City = ""
            Else
                Me.ShipAddress_City = dr("ShipAddress_City")
            End If

            If IsDBNull(dr("ShipAddress_State")) Then
                Me.ShipAddress_State = ""
            Else
                Me.ShipAddress_State = dr("ShipAddress_State")
            End If

            If IsDBNull(dr("ShipAddress_PostalCode")) Then
                Me.ShipAddress_PostalCode = ""
            Else
                Me.ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            End If

            If IsDBNull(dr("ShipAddress_Country")) Then
                Me.ShipAddress_Country = ""
            Else
                Me.ShipAddress_Country = dr("ShipAddress_Country")
            End If

            If IsDBNull(dr("ShipAddress_Note")) Then
                Me.ShipAddress_Note = ""
            Else
                Me.ShipAddress_Note = dr("ShipAddress_Note")
            End If

            If IsDBNull(dr("IsPending")) Then
                Me.IsPending = ""
            Else
                ' If the column is boolean, the implicit conversion stores "True" or "False". That
                ' text is what QBFormatBoolean receives when the flag is sent.
                Me.IsPending = dr("IsPending")
            End If

            If IsDBNull(dr("PONumber")) Then
                Me.PONumber = ""
            Else
                Me.PONumber = dr("PONumber")
            End If

            If IsDBNull(dr("TermsRef_ListID")) Then
                Me.TermsRef_ListID = ""
            Else
                Me.TermsRef_ListID = dr("TermsRef_ListID")
            End If

            If IsDBNull(dr("TermsRef_FullName")) Then
                Me.TermsRef_FullName = ""
            Else
                Me.TermsRef_FullName = dr("TermsRef_FullName")
            End If

            If IsDBNull(dr("DueDate")) Then
                Me.DueDate = ""
            Else
                Me.DueDate = dr("DueDate")
            End If

            If IsDBNull(dr("SalesRepRef_ListID")) Then
                Me.SalesRepRef_ListID = ""
            Else
                Me.SalesRepRef_ListID = dr("SalesRepRef_ListID")
            End If

            If IsDBNull(dr("SalesRepRef_FullName")) Then
                Me.SalesRepRef_FullName = ""
            Else
                Me.SalesRepRef_FullName = dr("SalesRepRef_FullName")
            End If

            If IsDBNull(dr("FOB")) Then
                Me.FOB = ""
            Else
                Me.FOB = dr("FOB")
            End If

            If IsDBNull(dr("ShipDate")) Then
                Me.ShipDate = ""
            Else
                Me.ShipDate = dr("ShipDate")
            End If

            If IsDBNull(dr("ShipMethodRef_ListID")) Then
                Me.ShipMethodRef_ListID = ""
            Else
                Me.ShipMethodRef_ListID = dr("ShipMethodRef_ListID")
            End If

            If IsDBNull(dr("ShipMethodRef_FullName")) Then
                Me.ShipMethodRef_FullName = ""
            Else
                Me.ShipMethodRef_FullName = dr("ShipMethodRef_FullName")
            End If

            If IsDBNull(dr("Subtotal")) Then
                Me.Subtotal = ""
            Else
                Me.Subtotal = dr("Subtotal")
            End If

            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                Me.ItemSalesTaxRef_ListID = ""
            Else
                Me.ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If

            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                Me.ItemSalesTaxRef_FullName = ""
            Else
                Me.ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If

            If IsDBNull(dr("SalesTaxPercentage")) Then
                Me.SalesTaxPercentage = ""
            Else
                Me.SalesTaxPercentage = dr("SalesTaxPercentage")
            End If

            If IsDBNull(dr("SalesTaxTotal")) Then
                Me.SalesTaxTotal = ""
            Else
                Me.SalesTaxTotal = dr("SalesTaxTotal")
            End If

            If IsDBNull(dr("TotalAmount")) Then
                Me.TotalAmount = ""
            Else
                Me.TotalAmount = dr("TotalAmount")
            End If

            If IsDBNull(dr("CreditRemaining")) Then
                Me.CreditRemaining = ""
            Else
                Me.CreditRemaining = dr("CreditRemaining")
            End If

            If IsDBNull(dr("CurrencyRef_ListID")) Then
                Me.CurrencyRef_ListID = ""
            Else
                Me.CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If

            If IsDBNull(dr("CurrencyRef_FullName")) Then
                Me.CurrencyRef_FullName = ""
            Else
                Me.CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If

            If IsDBNull(dr("ExchangeRate")) Then
                Me.ExchangeRate = ""
            Else
                ' A numeric column is stored as culture-formatted text, and the BuildXml methods
                ' parse it back with Decimal.Parse under the current culture. The round trip holds
                ' only as long as the culture is the same at both points.
                Me.ExchangeRate = dr("ExchangeRate")
            End If

            If IsDBNull(dr("CreditRemainingInHomeCurrency")) Then
                Me.CreditRemainingInHomeCurrency = ""
            Else
                Me.CreditRemainingInHomeCurrency = dr("CreditRemainingInHomeCurrency")
            End If

            If IsDBNull(dr("Memo")) Then
                Me.Memo = ""
            Else
                Me.Memo = dr("Memo")
            End If

            If IsDBNull(dr("CustomerMsgRef_ListID")) Then
                Me.CustomerMsgRef_ListID = ""
            Else
                Me.CustomerMsgRef_ListID = dr("CustomerMsgRef_ListID")
            End If

            If IsDBNull(dr("CustomerMsgRef_FullName")) Then
                Me.CustomerMsgRef_FullName = ""
            Else
                Me.CustomerMsgRef_FullName = dr("CustomerMsgRef_FullName")
            End If

            If IsDBNull(dr("IsToBePrinted")) Then
                Me.IsToBePrinted = ""
            Else
                Me.IsToBePrinted = dr("IsToBePrinted")
            End If

            If IsDBNull(dr("IsToBeEmailed")) Then
                Me.IsToBeEmailed = ""
            Else
                Me.IsToBeEmailed = dr("IsToBeEmailed")
            End If

            If IsDBNull(dr("IsTaxIncluded")) Then
                Me.IsTaxIncluded = ""
            Else
                Me.IsTaxIncluded = dr("IsTaxIncluded")
            End If

            If IsDBNull(dr("CustSalesTaxCodeRef_ListID")) Then
                Me.CustSalesTaxCodeRef_ListID = ""
            Else
                Me.CustSalesTaxCodeRef_ListID = dr("CustSalesTaxCodeRef_ListID")
            End If

            If IsDBNull(dr("CustSalesTaxCodeRef_FullName")) Then
                Me.CustSalesTaxCodeRef_FullName = ""
            Else
                Me.CustSalesTaxCodeRef_FullName = dr("CustSalesTaxCodeRef_FullName")
            End If

            If IsDBNull(dr("Other")) Then
                Me.Other = ""
            Else
                Me.Other = dr("Other")
            End If

            If IsDBNull(dr("CustomField1")) Then
                Me.CustomField1 = ""
            Else
                Me.CustomField1 = dr("CustomField1")
            End If

            If IsDBNull(dr("CustomField2")) Then
                Me.CustomField2 = ""
            Else
                Me.CustomField2 = dr("CustomField2")
            End If

            If IsDBNull(dr("CustomField3")) Then
                Me.CustomField3 = ""
            Else
                Me.CustomField3 = dr("CustomField3")
            End If

            If IsDBNull(dr("CustomField4")) Then
                Me.CustomField4 = ""
            Else
                Me.CustomField4 = dr("CustomField4")
            End If

            If IsDBNull(dr("CustomField5")) Then
                Me.CustomField5 = ""
            Else
                Me.CustomField5 = dr("CustomField5")
            End If

            If IsDBNull(dr("CustomField6")) Then
                Me.CustomField6 = ""
            Else
                Me.CustomField6 = dr("CustomField6")
            End If

            If IsDBNull(dr("CustomField7")) Then
                Me.CustomField7 = ""
            Else
                Me.CustomField7 = dr("CustomField7")
            End If

            If IsDBNull(dr("CustomField8")) Then
                Me.CustomField8 = ""
            Else
                Me.CustomField8 = dr("CustomField8")
            End If

            If IsDBNull(dr("CustomField9")) Then
                Me.CustomField9 = ""
            Else
                Me.CustomField9 = dr("CustomField9")
            End If

            If IsDBNull(dr("CustomField10")) Then
                Me.CustomField10 = ""
            Else
                Me.CustomField10 = dr("CustomField10")
            End If

            If IsDBNull(dr("CustomField11")) Then
                Me.CustomField11 = ""
            Else
                Me.CustomField11 = dr("CustomField11")
            End If

            If IsDBNull(dr("CustomField12")) Then
                Me.CustomField12 = ""
            Else
                Me.CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) Then
                Me.CustomField13 = ""
            Else
                Me.CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) Then
                Me.CustomField14 = ""
            Else
                Me.CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) Then
                Me.CustomField15 = ""
            Else
                Me.CustomField15 = dr("CustomField15")
            End If

            If IsDBNull(dr("ExternalGUID")) Then
                Me.ExternalGUID = ""
            Else
                Me.ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) Then
                Me.UserData = ""
            Else
                Me.UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Me.Operation = ""
            Else
                ' Operation is the last column read, so any failure earlier in the block leaves it
                ' at its previous value. For example, a row value of "M" ends up stored as "m", so
                ' callers must compare against lowercase codes.
                Me.Operation = LCase(dr("Operation"))   'A=add & M=modify & D=del. Changed to Lcase for easier comparison.
            End If
        Catch ex As Exception
            ' The error is both written to the log and passed to NewError, tagged with the class
            ' name, the method name and the current gIDKEYUpdating. It is not rethrown.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditMemo: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemo", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Check Before Adding to QB
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Returns "" when the record may be added, otherwise the collected messages. Messages
        ' added here are appended with &= and no separator.
        Dim strError As String
        Try
            'Initialize
            strError = ""

            'Must have data in field marked as must
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then
                ' Either reference field is enough. For example, ListID "" with FullName "Retail"
                ' passes this check, and BuildXml_AddRq will then send the FullName.
                strError &= "To add a CreditMemo, you need to enter a CustomerRef ListID or FullName."
            End If

            ' Every detail line is checked in the list's current order, and each receives the same
            ' strError. Only strError is returned, so a line's messages reach the caller only if
            ' that line method writes back through its parameter.
            For Each memoLineRet As CreditMemoLineRet In creditMemoLineRetList
                memoLineRet.CheckBeforeSend_AddRq(strError)
            Next

            ' An empty string here means the customer check passed and no line check added text.
            Return strError

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CreditMemo: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemo", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' An exception becomes a non-empty return value. A caller that tests for "" therefore
            ' treats it as a failed check, just like a validation message.
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Check Before Modifying to QB
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        ' Returns "" when the record can be modified. Only TxnID and EditSequence are checked;
        ' unlike the add check, neither the customer nor the detail lines are examined.
        Dim strError1 As String
        Try
            'Initialize
            strError1 = ""

            'List all the fields that MUST have data
            If TxnID = "" Then
                ' When both identifiers are empty, the two messages are joined directly, giving
                ' "...a valid TxnID.To update..." with no space between the sentences.
                strError1 &= "To update a CreditMemo record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                strError1 &= "To update a CreditMemo record, you have to provide a valid EditSequence."
            End If

            Return strError1

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. CreditMemo: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemo", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Build Xml file for Add
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Writes the header fields and then every detail line into the shared gXmlBuilder. The
        ' return value is only a status: "" on success or the exception message. This method opens
        ' no enclosing aggregate of its own, so the content goes into whatever the builder has
        ' open at the time of the call. Elements are written in the order of the blocks below, so
        ' moving a block moves its element in the output.
        Try
            Dim myXmlbldr As XMLBLDR = gXmlBuilder

            'CustomerRef Aggregate and fields
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                ' A reference aggregate is opened only when one field of its pair is set, and it
                ' then holds exactly one child. For example, ListID "X1" with FullName "Retail"
                ' gives CustomerRef containing only ListID X1. ListID "" with FullName "Retail"
                ' gives only FullName Retail.
                myXmlbldr.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", CustomerRef_ListID)
                ' The And ListID = "" condition is what keeps FullName out when both fields are
                ' set; without it, the aggregate would carry both children. The same condition
                ' appears in every reference block below.
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then myXmlbldr.CreateElement("FullName", CustomerRef_FullName)
                myXmlbldr.EndAggregate("CustomerRef")
            End If

            'ClassRef Aggregate and fields
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                ' ClassRef is optional; unlike CustomerRef, neither check method requires it.
                myXmlbldr.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ClassRef_FullName)
                myXmlbldr.EndAggregate("ClassRef")
            End If

            'ARAccountRef Aggregate and fields
            If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ARAccountRef", "", "", "")
                If ARAccountRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ARAccountRef_ListID)
                If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ARAccountRef_FullName)
                myXmlbldr.EndAggregate("ARAccountRef")
            End If

            'TemplateRef Aggregate and fields
            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                ' TemplateRef follows the same ListID-first rule. Like every optional block here,
                ' an empty pair produces no element at all rather than an empty aggregate.
                myXmlbldr.OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then myXmlbldr.CreateElement("FullName", TemplateRef_FullName)
                myXmlbldr.EndAggregate("TemplateRef")
            End If

            'Field - TxnDate
            If TxnDate <> "" Then
                ' QBFormatDate runs twice, once to test the value and once to write it. A date for
                ' which it returns "" is dropped silently, and the method still reports success
                ' with "".
                If myXmlbldr.QBFormatDate(TxnDate) <> "" Then myXmlbldr.CreateElement("TxnDate", myXmlbldr.QBFormatDate(TxnDate))
            End If

            'Field - RefNumber
            If RefNumber <> "" Then myXmlbldr.CreateElement("RefNumber", RefNumber)

            'BillAddress Aggregate and fields
            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_State <> "" Or BillAddress_PostalCode <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                ' The aggregate is opened if any address part is non-empty, and then only the
                ' non-empty parts are written. For example, with only BillAddress_City =
                ' "Springfield" set, the output is a BillAddress holding a single City child. With
                ' every part empty, no BillAddress element is written.
                myXmlbldr.OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then myXmlbldr.CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then myXmlbldr.CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then myXmlbldr.CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then myXmlbldr.CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then myXmlbldr.CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then myXmlbldr.CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then myXmlbldr.CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then myXmlbldr.CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then myXmlbldr.CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then myXmlbldr.CreateElement("Note", BillAddress_Note)
                myXmlbldr.EndAggregate("BillAddress")
            End If

            'ShipAddress Aggregate and fields
            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                ' Built exactly like BillAddress, but from the ShipAddress_ fields.
                myXmlbldr.OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then myXmlbldr.CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then myXmlbldr.CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then myXmlbldr.CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then myXmlbldr.CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then myXmlbldr.CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then myXmlbldr.CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then myXmlbldr.CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then myXmlbldr.CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then myXmlbldr.CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then myXmlbldr.CreateElement("Note", ShipAddress_Note)
                myXmlbldr.EndAggregate("ShipAddress")
            End If

            'Field - IsPending
            If IsPending <> "" Then myXmlbldr.CreateElement("IsPending", myXmlbldr.QBFormatBoolean(IsPending))

            'Field - PONumber
            If PONumber <> "" Then myXmlbldr.CreateElement("PONumber", PONumber)

            'TermsRef Aggregate and fields
            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("TermsRef", "", "", "")
                If TermsRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", TermsRef_ListID)
                If TermsRef_FullName <> "" And TermsRef_ListID = "" Then myXmlbldr.CreateElement("FullName", TermsRef_FullName)
                myXmlbldr.EndAggregate("TermsRef")
            End If

            'Field - DueDate
            If DueDate <> "" Then
                ' DueDate is tested on its own, so it is still sent even if TxnDate was dropped
                ' because QBFormatDate returned "" for it.
                If myXmlbldr.QBFormatDate(DueDate) <> "" Then myXmlbldr.CreateElement("DueDate", myXmlbldr.QBFormatDate(DueDate))
            End If

            'SalesRepRef Aggregate and fields
            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then myXmlbldr.CreateElement("FullName", SalesRepRef_FullName)
                myXmlbldr.EndAggregate("SalesRepRef")
            End If

            'Field - FOB
            If FOB <> "" Then myXmlbldr.CreateElement("FOB", FOB)

            'Field - ShipDate
            If ShipDate <> "" Then
                If myXmlbldr.QBFormatDate(ShipDate) <> "" Then myXmlbldr.CreateElement("ShipDate", myXmlbldr.QBFormatDate(ShipDate))
            End If

            'ShipMethodRef Aggregate and fields
            If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ShipMethodRef", "", "", "")
                If ShipMethodRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ShipMethodRef_ListID)
                If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ShipMethodRef_FullName)
                myXmlbldr.EndAggregate("ShipMethodRef")
            End If

            'ItemSalesTaxRef Aggregate and fields
            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                myXmlbldr.EndAggregate("ItemSalesTaxRef")
            End If

            'Field - Memo
            If Memo <> "" Then myXmlbldr.CreateElement("Memo", Memo)

            'CustomerMsgRef Aggregate and fields
            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then myXmlbldr.CreateElement("FullName", CustomerMsgRef_FullName)
                myXmlbldr.EndAggregate("CustomerMsgRef")
            End If

            'Field - IsToBePrinted
            If IsToBePrinted <> "" Then myXmlbldr.CreateElement("IsToBePrinted", myXmlbldr.QBFormatBoolean(IsToBePrinted))

            'Field - IsToBeEmailed
            If IsToBeEmailed <> "" Then myXmlbldr.CreateElement("IsToBeEmailed", myXmlbldr.QBFormatBoolean(IsToBeEmailed))

            'Field - IsTaxIncluded
            If gQBAU Or gQBCA Or gQBUK Then
                ' The region globals are read on every build, so changing them between calls
                ' changes what the same object emits. When none of them is true, IsTaxIncluded is
                ' ignored even if it is set.
                If IsTaxIncluded <> "" Then myXmlbldr.CreateElement("IsTaxIncluded", myXmlbldr.QBFormatBoolean(IsTaxIncluded))
            End If

            'CustomerSalesTaxCodeRef Aggregate and fields
            If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                If CustSalesTaxCodeRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then myXmlbldr.CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                myXmlbldr.EndAggregate("CustomerSalesTaxCodeRef")
            End If

            'Field - Other
            If Other <> "" Then myXmlbldr.CreateElement("Other", Other)

            ' Decimal.Parse throws on text that is not a number, such as "n/a". The Catch then
            ' returns the message after all earlier header elements have been written to the
            ' builder but before any detail line.
            If ExchangeRate <> "" Then myXmlbldr.CreateElement("ExchangeRate", myXmlbldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            ' ExternalGUID goes into the add request whenever it is non-empty.
            If ExternalGUID <> "" Then myXmlbldr.CreateElement("ExternalGUID", ExternalGUID)

            ' The sort runs only when the global gSortRecordsBySeqNum is true, and it runs just
            ' before the lines are written. It replaces creditMemoLineRetList itself, so the
            ' object keeps the new order after this call returns.
            If gSortRecordsBySeqNum Then SortCreditMemoLineRetBySeqNum()

            ' Lines are written after all header elements, one per list entry, in the list's
            ' current order.
            For Each memoLineRet As CreditMemoLineRet In creditMemoLineRetList
                memoLineRet.BuildXml_AddRq()
            Next

            ' Clears only the local variable; gXmlBuilder keeps the built content for the caller.
            myXmlbldr = Nothing
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CreditMemo: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemo", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' On failure the message goes back to the caller. Elements already written through the
            ' builder are not removed by this method.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Build Xml data before sending to QB
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Produces the same output as BuildXml_AddRq, preceded by TxnID and EditSequence and
        ' without ExternalGUID; the detail lines use their modify form. CheckBeforeSend_ModRq
        ' rejects an empty TxnID or EditSequence, but this method only skips an empty one.
        ' Building without running that check first can therefore yield a body with no TxnID.
        Try
            Dim myXmlbldr As XMLBLDR = gXmlBuilder

            'TxnID 
            If TxnID <> "" Then myXmlbldr.CreateElement("TxnID", TxnID)

            'Edit Sequence
            If EditSequence <> "" Then myXmlbldr.CreateElement("EditSequence", EditSequence)

            'CustomerRef Aggregate and fields
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then myXmlbldr.CreateElement("FullName", CustomerRef_FullName)
                myXmlbldr.EndAggregate("CustomerRef")
            End If

            'ClassRef Aggregate and fields
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ClassRef_FullName)
                myXmlbldr.EndAggregate("ClassRef")
            End If

            'ARAccountRef Aggregate and fields
            If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ARAccountRef", "", "", "")
                If ARAccountRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ARAccountRef_ListID)
                If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ARAccountRef_FullName)
                myXmlbldr.EndAggregate("ARAccountRef")
            End If

            'TemplateRef Aggregate and fields
            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then myXmlbldr.CreateElement("FullName", TemplateRef_FullName)
                myXmlbldr.EndAggregate("TemplateRef")
            End If

            'Field - TxnDate
            If TxnDate <> "" Then
                If myXmlbldr.QBFormatDate(TxnDate) <> "" Then myXmlbldr.CreateElement("TxnDate", myXmlbldr.QBFormatDate(TxnDate))
            End If

            'Field - RefNumber
            If RefNumber <> "" Then myXmlbldr.CreateElement("RefNumber", RefNumber)

            'BillAddress Aggregate and fields
            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_State <> "" Or BillAddress_PostalCode <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                ' On modify, address parts are again written one by one, so only non-empty parts
                ' are sent. A part that is NULL or empty in the database is simply left out of the
                ' request.
                myXmlbldr.OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then myXmlbldr.CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then myXmlbldr.CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then myXmlbldr.CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then myXmlbldr.CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then myXmlbldr.CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then myXmlbldr.CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then myXmlbldr.CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then myXmlbldr.CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then myXmlbldr.CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then myXmlbldr.CreateElement("Note", BillAddress_Note)
                myXmlbldr.EndAggregate("BillAddress")
            End If

            'ShipAddress Aggregate and fields
            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                myXmlbldr.OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then myXmlbldr.CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then myXmlbldr.CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then myXmlbldr.CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then myXmlbldr.CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then myXmlbldr.CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then myXmlbldr.CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then myXmlbldr.CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then myXmlbldr.CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then myXmlbldr.CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then myXmlbldr.CreateElement("Note", ShipAddress_Note)
                myXmlbldr.EndAggregate("ShipAddress")
            End If

            'Field - IsPending
            If IsPending <> "" Then myXmlbldr.CreateElement("IsPending", myXmlbldr.QBFormatBoolean(IsPending))

            'Field - PONumber
            If PONumber <> "" Then myXmlbldr.CreateElement("PONumber", PONumber)

            'TermsRef Aggregate and fields
            If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("TermsRef", "", "", "")
                If TermsRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", TermsRef_ListID)
                If TermsRef_FullName <> "" And TermsRef_ListID = "" Then myXmlbldr.CreateElement("FullName", TermsRef_FullName)
                myXmlbldr.EndAggregate("TermsRef")
            End If

            'Field - DueDate
            If DueDate <> "" Then
                If myXmlbldr.QBFormatDate(DueDate) <> "" Then myXmlbldr.CreateElement("DueDate", myXmlbldr.QBFormatDate(DueDate))
            End If

            'SalesRepRef Aggregate and fields
            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then myXmlbldr.CreateElement("FullName", SalesRepRef_FullName)
                myXmlbldr.EndAggregate("SalesRepRef")
            End If

            'Field - FOB
            If FOB <> "" Then myXmlbldr.CreateElement("FOB", FOB)

            'Field - ShipDate
            If ShipDate <> "" Then
                If myXmlbldr.QBFormatDate(ShipDate) <> "" Then myXmlbldr.CreateElement("ShipDate", myXmlbldr.QBFormatDate(ShipDate))
            End If

            'ShipMethodRef Aggregate and fields
            If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ShipMethodRef", "", "", "")
                If ShipMethodRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ShipMethodRef_ListID)
                If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ShipMethodRef_FullName)
                myXmlbldr.EndAggregate("ShipMethodRef")
            End If

            'ItemSalesTaxRef Aggregate and fields
            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then myXmlbldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                myXmlbldr.EndAggregate("ItemSalesTaxRef")
            End If

            'Field - Memo
            If Memo <> "" Then myXmlbldr.CreateElement("Memo", Memo)

            'CustomerMsgRef Aggregate and fields
            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then myXmlbldr.CreateElement("FullName", CustomerMsgRef_FullName)
                myXmlbldr.EndAggregate("CustomerMsgRef")
            End If

            'Field - IsToBePrinted
            If IsToBePrinted <> "" Then myXmlbldr.CreateElement("IsToBePrinted", myXmlbldr.QBFormatBoolean(IsToBePrinted))

            'Field - IsToBeEmailed
            If IsToBeEmailed <> "" Then myXmlbldr.CreateElement("IsToBeEmailed", myXmlbldr.QBFormatBoolean(IsToBeEmailed))

            'Field - IsTaxIncluded
            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then myXmlbldr.CreateElement("IsTaxIncluded", myXmlbldr.QBFormatBoolean(IsTaxIncluded))
            End If

            'CustomerSalesTaxCodeRef Aggregate and fields
            If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                myXmlbldr.OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                If CustSalesTaxCodeRef_ListID <> "" Then myXmlbldr.CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then myXmlbldr.CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                myXmlbldr.EndAggregate("CustomerSalesTaxCodeRef")
            End If

            'Field - Other
            If Other <> "" Then myXmlbldr.CreateElement("Other", Other)

            ' Parsed the same way as in the add request, so a parse failure here also ends the
            ' build before any detail line is written.
            If ExchangeRate <> "" Then myXmlbldr.CreateElement("ExchangeRate", myXmlbldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

            ' Sorting is done here too, so a record built for modify is reordered in the same way
            ' as one built for add.
            If gSortRecordsBySeqNum Then SortCreditMemoLineRetBySeqNum()

            For Each memoLineRet As CreditMemoLineRet In creditMemoLineRetList
                ' Each line writes its modify form, which is a different CreditMemoLineRet method
                ' from the one the add path calls.
                memoLineRet.BuildXml_ModRq()
            Next

            myXmlbldr = Nothing
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditMemo: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemo", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reorders creditMemoLineRetList by SeqNum, then moves every line whose SeqNum is -1 or whose
    ''' TxnLineID is "-1" to the end. Worked example with lines (SeqNum, TxnLineID) = (3,"a"),
    ''' (-1,"b"), (1,"-1"). Ordering gives (-1,"b"), (1,"-1"), (3,"a"). The first pass keeps only
    ''' (3,"a"), and the second appends (-1,"b") then (1,"-1"). The final order is (3,"a"),
    ''' (-1,"b"), (1,"-1").
    ''' </summary>
    Private Sub SortCreditMemoLineRetBySeqNum()
        Try
            Dim CreditMemoLineRetListSorted As List(Of CreditMemoLineRet)
            ' OrderBy is a stable sort, so lines with equal SeqNum keep their original relative
            ' order. ToList builds the sorted copy before the field is replaced, so the copy no
            ' longer depends on the old list.
            CreditMemoLineRetListSorted = creditMemoLineRetList.OrderBy(Function(CreditMemoLineRet) CreditMemoLineRet.SeqNum).ToList

            ' Assigns a fresh list to the field instead of clearing the old one; the sorted copy
            ' built above still holds every line.
            creditMemoLineRetList = New List(Of CreditMemoLineRet)

            For Each CreditMemoLineRet As CreditMemoLineRet In CreditMemoLineRetListSorted

                ' The two pass conditions are exact complements ("not -1 and not "-1"" against "-1
                ' or "-1""). Each line is therefore added exactly once, and the count stays the
                ' same.
                If CreditMemoLineRet.SeqNum <> -1 And CreditMemoLineRet.TxnLineID <> "-1" Then
                    creditMemoLineRetList.Add(CreditMemoLineRet)
                End If
            Next
            For Each CreditMemoLineRet As CreditMemoLineRet In CreditMemoLineRetListSorted
                ' Flagged lines keep the relative SeqNum order they had in the sorted copy.
                If CreditMemoLineRet.SeqNum = -1 Or CreditMemoLineRet.TxnLineID = "-1" Then

                    creditMemoLineRetList.Add(CreditMemoLineRet)
                End If
            Next

        Catch ex As Exception
            ' A failure is logged and recorded but not rethrown. The calling BuildXml method then
            ' writes whatever lines the field holds at that moment.
            glog.LogEntry(gError, ex.Message & ". Method: SortCreditMemoLineRetBySeqNum. CreditMemo: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditMemo", "SortCreditMemoLineRetBySeqNum", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
End Class
