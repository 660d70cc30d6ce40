' Turns an XML response holding refund-by-credit-card transactions into ARRefundCreditCard objects
' and appends them to a list the caller supplies. WalkARRefundCreditCardQueryRs loads the response
' text, which is either its argument or the shared gResponse. It picks the first query or add
' response element, stores it in the shared gResponseNode, and, when gStatusCode is not negative,
' passes each ARRefundCreditCardRet element to WalkARRefundCreditCardRet. That method copies every
' element that is present into a new object, including the nested refs, address, card input and
' result blocks and applied-to-transaction children, then adds the object to the list. Both
' methods stop early when the shared gCancel flag is set, and each catches its own exceptions,
' logs them through glog and NewError, and does not rethrow.
Imports System.Xml


Partial Public Class ARRefundCreditCards

    ''' <summary>
    ''' Delegate signatures for callbacks: one with no arguments, two that carry a sent count and a
    ''' total count, one that carries a table name and one that carries status text.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

    '----------------------------------------------------------------------------------------------------------

    Private Sub WalkARRefundCreditCardQueryRs(ByVal _aRRefundCreditCardList As List(Of ARRefundCreditCard), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try

            ' Checked before any parsing, so a cancelled run leaves the list untouched.
            If gCancel = True Then Exit Sub

            ' A new document is built on every call, so nothing parsed here is shared between
            ' calls except gResponseNode.
            Dim tXmlDoc As New XmlDocument

            ' An empty _Response falls back to the shared gResponse text. Malformed XML makes
            ' LoadXml throw, which lands in the Catch below, and nothing is added to the list.
            If _Response <> "" Then tXmlDoc.LoadXml(_Response) Else tXmlDoc.LoadXml(gResponse)

            Dim tResponseList As XmlNodeList

            ' The same walker serves both response kinds: True looks for ARRefundCreditCardAddRs,
            ' and False looks for ARRefundCreditCardQueryRs.
            If _AddRs = True Then
                tResponseList = tXmlDoc.GetElementsByTagName("ARRefundCreditCardAddRs")
            Else
                tResponseList = tXmlDoc.GetElementsByTagName("ARRefundCreditCardQueryRs")
            End If

            ' When the expected response element is missing, the method returns without error and
            ' the list is unchanged.
            If tResponseList.Count > 0 Then

                ' Only the first matching response element is used. Keeping it in gResponseNode
                ' makes it visible to other code that shares that field.
                gResponseNode = tResponseList.Item(0)

                ' A negative status skips record parsing entirely. A gStatusCode that is not
                ' numeric makes Convert.ToInt32 throw, and that is handled by the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' An XPath starting with // is evaluated from the document root, so this
                    ' returns every ARRefundCreditCardRet element in the loaded document.
                    Dim tXnNodeList As XmlNodeList = gResponseNode.SelectNodes("//ARRefundCreditCardRet")

                    For i As Integer = 0 To tXnNodeList.Count - 1

                        ' Cancelling part way keeps the records already appended and skips the
                        ' rest.
                        If gCancel = True Then Exit For

                        Dim tXnNode As XmlNode = tXnNodeList.Item(i)

                        ' Each record is parsed in its own Try, so one bad record is logged and
                        ' skipped while the loop goes on with the next.
                        WalkARRefundCreditCardRet(tXnNode, _aRRefundCreditCardList)

                    Next
                End If
            End If


        Catch ex As Exception

            ' The exception is swallowed after logging, so the caller cannot tell a failed parse
            ' from an empty result except through the log and NewError.
            glog.LogEntry(gError, "Error Parsing ARRefundCreditCard Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkARRefundCreditCardQueryRs", ex.Message, "")

        End Try

    End Sub

    ''' <summary>
    ''' Builds one ARRefundCreditCard from a single ARRefundCreditCardRet node and appends it to the
    ''' list. Because the Add is the last step inside the Try, an exception at any field drops the
    ''' whole record rather than adding a half-filled one. A cancelled run or a Nothing node also
    ''' adds nothing.
    ''' </summary>
    Private Sub WalkARRefundCreditCardRet(ByVal ARRefundCreditCardRet As XmlNode, ByVal _aRRefundCreditCardList As List(Of ARRefundCreditCard))

        Try

            If gCancel = True Then Exit Sub

            If ARRefundCreditCardRet Is Nothing Then Exit Sub

            Dim aRRefundCreditCardObj As New ARRefundCreditCard

            With aRRefundCreditCardObj


                ' Every field follows the same pattern: the element is looked up once to test that
                ' it exists and again to read its text. A missing element leaves the property at
                ' whatever value the new object starts with.
                If ARRefundCreditCardRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = ARRefundCreditCardRet.SelectSingleNode("./TxnID").InnerText
                ' Date and time elements go through DateTimeFromQBToDB before they are stored,
                ' unlike the plain text fields.
                If ARRefundCreditCardRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ARRefundCreditCardRet.SelectSingleNode("./TimeCreated").InnerText)
                If ARRefundCreditCardRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ARRefundCreditCardRet.SelectSingleNode("./TimeModified").InnerText)
                If ARRefundCreditCardRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ARRefundCreditCardRet.SelectSingleNode("./EditSequence").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = ARRefundCreditCardRet.SelectSingleNode("./TxnNumber").InnerText

                ' The parent ref is tested first, then ListID and FullName are read separately, so
                ' a ref that carries only one of them fills only that property.
                If ARRefundCreditCardRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/ListID") IsNot Nothing Then .RefundFromAccountRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/FullName") IsNot Nothing Then .RefundFromAccountRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/FullName").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/ListID") IsNot Nothing Then .ARAccountRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/FullName") IsNot Nothing Then .ARAccountRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If

                ' TxnDate goes through the same conversion as TimeCreated and TimeModified.
                If ARRefundCreditCardRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(ARRefundCreditCardRet.SelectSingleNode("./TxnDate").InnerText)
                If ARRefundCreditCardRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = ARRefundCreditCardRet.SelectSingleNode("./RefNumber").InnerText
                ' Amount elements are assigned straight from element text, so any conversion
                ' depends on how the property is declared.
                If ARRefundCreditCardRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = ARRefundCreditCardRet.SelectSingleNode("./TotalAmount").InnerText
                ' Each address line and part is optional on its own. An Address element with only
                ' City, for example, sets Address_City and nothing else.
                If ARRefundCreditCardRet.SelectSingleNode("./Address") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then .Address_Addr1 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr1").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then .Address_Addr2 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr2").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then .Address_Addr3 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr3").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then .Address_Addr4 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr4").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then .Address_Addr5 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr5").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/City") IsNot Nothing Then .Address_City = ARRefundCreditCardRet.SelectSingleNode("./Address/City").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/State") IsNot Nothing Then .Address_State = ARRefundCreditCardRet.SelectSingleNode("./Address/State").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then .Address_PostalCode = ARRefundCreditCardRet.SelectSingleNode("./Address/PostalCode").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Country") IsNot Nothing Then .Address_Country = ARRefundCreditCardRet.SelectSingleNode("./Address/Country").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Note") IsNot Nothing Then .Address_Note = ARRefundCreditCardRet.SelectSingleNode("./Address/Note").InnerText
                End If
                ' Same ListID and FullName pattern as the other refs.
                If ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/ListID") IsNot Nothing Then .PaymentMethodRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/FullName") IsNot Nothing Then .PaymentMethodRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If

                If ARRefundCreditCardRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = ARRefundCreditCardRet.SelectSingleNode("./Memo").InnerText
                ' Card data is read only from this wrapper, and its input block and result block
                ' are handled independently, so either one can be filled without the other.
                If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then

                    ' These paths start at the refund node and go through CreditCardTxnInfo, so
                    ' they match the CreditCardTxnInputInfo nested inside it.
                    ' The block runs only when a CreditCardTxnInfo element is present.
                    If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                        ' Input-block values are stored under the CCTII_ prefix exactly as they
                        ' appear in the element text.
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then .CCTII_CreditCardNumber = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then .CCTII_ExpirationMonth = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then .CCTII_ExpirationYear = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then .CCTII_NameOnCard = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then .CCTII_CreditCardAddress = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then .CCTII_CreditCardPostalCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then .CCTII_CommercialCardCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then .CCTII_TransactionMode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then .CCTII_CreditCardTxnType = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                    End If

                    ' As with the input block, this looks for CreditCardTxnResultInfo inside
                    ' CreditCardTxnInfo, and only when CreditCardTxnInfo exists.
                    If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                        ' Result-block values are stored under the CCTRI_ prefix.
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then .CCTRI_ResultCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then .CCTRI_ResultMessage = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then .CCTRI_CreditCardTransID = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then .CCTRI_MerchantAccountNumber = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then .CCTRI_AuthorizationCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then .CCTRI_AVSStreet = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then .CCTRI_AVSZip = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then .CCTRI_CardSecurityCodeMatch = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then .CCTRI_ReconBatchID = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then .CCTRI_PaymentGroupingCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then .CCTRI_PaymentStatus = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                        ' TxnAuthorizationTime is the only value in the result block that goes
                        ' through DateTimeFromQBToDB. TxnAuthorizationStamp on the next line is
                        ' kept as text.
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then .CCTRI_TxnAuthorizationTime = DateTimeFromQBToDB(ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText)
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then .CCTRI_TxnAuthorizationStamp = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then .CCTRI_ClientTransID = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                    End If

                End If


                ' The home-currency total and exchange rate are optional and are copied as text
                ' like TotalAmount.
                If ARRefundCreditCardRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = ARRefundCreditCardRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = ARRefundCreditCardRet.SelectSingleNode("./ExchangeRate").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If

                ' The relative path matches only RefundAppliedToTxnRet elements that are direct
                ' children of this refund node. When there are none, the list is empty and the
                ' loop runs from 0 to -1, which means zero times.
                Dim appliedToTxnNodeList As XmlNodeList = ARRefundCreditCardRet.SelectNodes("./RefundAppliedToTxnRet")

                If appliedToTxnNodeList IsNot Nothing Then

                    Dim iTemp As Integer = 0
                    Dim appliedToTxn As AppliedToTxnRet

                    For iTemp = 0 To appliedToTxnNodeList.Count - 1
                        Dim appliedToTxnNode As XmlNode = appliedToTxnNodeList.Item(iTemp)
                        ' A fresh object is made on every pass, so each list entry is a separate
                        ' instance rather than one reused reference.
                        appliedToTxn = New AppliedToTxnRet

                        With appliedToTxn
                            If appliedToTxnNode.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = appliedToTxnNode.SelectSingleNode("./TxnID").InnerText
                            If appliedToTxnNode.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = appliedToTxnNode.SelectSingleNode("./TxnType").InnerText
                            ' Unlike the refund's own dates, which go through DateTimeFromQBToDB, this date
                            ' is stored as the raw element text.
                            If appliedToTxnNode.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = appliedToTxnNode.SelectSingleNode("./TxnDate").InnerText
                            If appliedToTxnNode.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = appliedToTxnNode.SelectSingleNode("./RefNumber").InnerText
                            If appliedToTxnNode.SelectSingleNode("./CreditRemaining") IsNot Nothing Then .CreditRemaining = appliedToTxnNode.SelectSingleNode("./CreditRemaining").InnerText
                            ' The RefundAmount element is stored in the Amount property, not in a
                            ' property named after the element.
                            If appliedToTxnNode.SelectSingleNode("./RefundAmount") IsNot Nothing Then .Amount = appliedToTxnNode.SelectSingleNode("./RefundAmount").InnerText
                            If appliedToTxnNode.SelectSingleNode("./CreditRemainingInHomeCurrency") IsNot Nothing Then .CreditRemainingInHomeCurrency = appliedToTxnNode.SelectSingleNode("./CreditRemainingInHomeCurrency").InnerText
                            If appliedToTxnNode.SelectSingleNode("./RefundAmountInHomeCurrency") IsNot Nothing Then .RefundAmountInHomeCurrency = appliedToTxnNode.SelectSingleNode("./RefundAmountInHomeCurrency").InnerText

                        End With

                        ' This sits outside the inner With, so .appliedToTxnRetList belongs to the
                        ' refund object. If that list were Nothing, Add would throw and the whole
                        ' refund would be dropped by the Catch.
                        .appliedToTxnRetList.Add(appliedToTxn)
                    Next

                End If


            End With

            ' This is reached only after every field and child has been read without an exception.
            _aRRefundCreditCardList.Add(aRRefundCreditCardObj)

        Catch ex As Exception
            ' Unlike the query walker, this log entry carries only the exception message with no
            ' table prefix. NewError receives this method's name so the failing stage can be told
            ' apart.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkARRefundCreditCardRet", ex.Message, "")
        End Try

    End Sub

    '---------------------------------------------------------------------------------------------------------

End Class
