' Turns an XML response into Customer objects and appends them to a list the caller supplies.
' WalkCustomerQueryRs loads the response text, which is either the string passed in or the shared
' gResponse. It stores the first CustomerAddRs, CustomerModRs or CustomerQueryRs element in the
' shared gResponseNode and passes each CustomerRet element to one of two walkers:
' WalkCustomerRetByListID keeps just the ListID, and WalkCustomerRet copies the customer's fields
' and builds child lists for ship-to addresses, additional contacts, contacts (each with its own
' additional contacts) and notes. Each child receives its owner's ListID as PARENT_IDKEY and a
' one-based SeqNum. The shared gCancel flag is checked before parsing and before each record, and
' each method catches its own exceptions, logging them and recording them through NewError instead
' of passing them up.
Option Strict Off
Option Explicit On

Imports Enumerations
Imports System
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports System.Collections.Generic

Partial Public Class Customers
#Region "Support"
#Region "Events"
    ''' <summary>
    ''' Handler signature that receives a status text.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    ''' <summary>
    ''' Handler signature that receives the name of the child table being handled.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    ''' <summary>
    ''' Handler signature for progress counts, such as 40 records sent out of 250 arriving as (40,
    ''' 250). ChildRecordEventEventHandler below has the same shape but is a separate delegate type.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Handler signature for cancellation, with no arguments. The walkers in this file learn of a
    ''' cancel by reading the shared gCancel flag, not through this delegate.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
#End Region

#Region "Walker"
    ''' <summary>
    ''' Parses one response document and appends a Customer to _customerList for each CustomerRet
    ''' found. The three Boolean flags choose which response wrapper to look for and whether to walk
    ''' records in full or by ListID alone. Nothing is returned: the caller reads the results from
    ''' the list it passed in, and on failure it sees only the customers appended before the error.
    ''' </summary>
    Private Sub WalkCustomerQueryRs(ByVal _customerList As List(Of Customer), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False, Optional ByVal _ByListID As Boolean = False)
        ' Any failure from here on, whether malformed XML, a bad status value or a lookup error,
        ' ends in the Catch below. Customers already added to _customerList stay there.
        Try
            '20210602- added cancel 
            If gCancel Then Exit Sub

            Dim _XMLDoc As New XmlDocument
            ' In VB a Nothing string compares equal to "", so passing Nothing also falls back to
            ' the shared gResponse text.
            If _Response <> "" Then
                ' LoadXml throws on text that is not well-formed XML. The Catch then logs the
                ' error and the list is left unchanged.
                _XMLDoc.LoadXml(_Response)
            Else
                _XMLDoc.LoadXml(gResponse)
            End If
            Dim nodeList As XmlNodeList
            ' The flags are tested in order, so if _AddRs and _ModRs are both True, only
            ' CustomerAddRs is searched for.
            If _AddRs Then
                nodeList = _XMLDoc.GetElementsByTagName("CustomerAddRs")
            ElseIf _ModRs Then
                nodeList = _XMLDoc.GetElementsByTagName("CustomerModRs")
            Else
                ' With neither flag set, the default is a query response.
                nodeList = _XMLDoc.GetElementsByTagName("CustomerQueryRs")
            End If

            ' If the document has none of the chosen wrapper elements, the method returns without
            ' touching the list or gResponseNode.
            If nodeList.Count > 0 Then
                ' Only the first matching wrapper is kept. gResponseNode is shared state, so other
                ' code that reads it afterwards sees this response's wrapper.
                gResponseNode = nodeList.Item(0)
                ' The status is read from the shared gStatusCode, not from the node just found. A
                ' negative value ends the walk with nothing added. A value that cannot be
                ' converted to an integer throws and ends in the Catch.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    'No Records Found
                    Exit Sub
                End If

                ' An XPath starting with "//" searches from the document root, not just beneath
                ' gResponseNode. Every CustomerRet element in the whole document is therefore
                ' collected, in document order.
                Dim CustomerRetList As XmlNodeList = gResponseNode.SelectNodes("//CustomerRet")
                Dim ctr As Integer
                ' When no CustomerRet elements exist, Count - 1 is -1 and the loop body never
                ' runs.
                For ctr = 0 To CustomerRetList.Count - 1
                    ' A cancel seen between records stops the loop. Customers walked before it
                    ' remain in the list.
                    If gCancel Then Exit For

                    Dim CustomerRet As XmlNode
                    CustomerRet = CustomerRetList.Item(ctr)
                    ' _ByListID picks the lightweight walker, which fills just ListID. Otherwise
                    ' each record is copied in full.
                    If _ByListID Then
                        WalkCustomerRetByListID(CustomerRet, _customerList)
                    Else
                        ' Both walkers catch their own exceptions, so one bad record is logged and
                        ' skipped while the loop goes on to the next.
                        WalkCustomerRet(CustomerRet, _customerList)
                    End If
                Next
            End If

        Catch ex As Exception
            ' The error is logged under gError with gMyName as the source, then recorded against
            ' this table and method name through NewError.
            glog.LogEntry(gError, "Error Parsing Customer Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCustomerQueryRs", ex.Message, "")
        End Try
    End Sub 'WalkCustomerQueryRs
    ''' <summary>
    ''' Builds a Customer that carries only the ListID of one CustomerRet node and appends it to the
    ''' list. This is the path WalkCustomerQueryRs takes when _ByListID is True.
    ''' </summary>
    Public Sub WalkCustomerRetByListID(ByVal CustomerRet As XmlNode, ByVal _customerList As List(Of Customer))
        Try
            '20210602- added cancel 
            If gCancel Then Exit Sub

            ' A Nothing node is ignored, and nothing is added.
            If CustomerRet Is Nothing Then
                Exit Sub
            End If

            ' Apart from ListID, every property of this Customer keeps whatever value a new
            ' Customer starts with.
            Dim tCustomer As New Customer
            With tCustomer
                'ListID
                If CustomerRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    ' If the node has no ListID child, the customer is still appended, with ListID
                    ' left at its default.
                    .ListID = CustomerRet.SelectSingleNode("./ListID").InnerText
                End If

            End With

            ' The customer is appended last, so a failure in the lookup above leaves the list
            ' without it.
            _customerList.Add(tCustomer)
        Catch ex As Exception
            ' The stack trace is logged together with the message, so the failing call can be
            ' located.
            glog.LogEntry(gError, "Trace:" & ex.StackTrace & ". " & ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkCustomerRetByListID", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Copies one CustomerRet node into a new Customer and appends it to _customerList. Scalar
    ''' fields are copied first, then custom fields, then the child lists. Each child gets the
    ''' customer's ListID as PARENT_IDKEY and its one-based position among its siblings as SeqNum.
    ''' An element missing from the XML leaves the matching property at its default; no error is
    ''' raised.
    ''' </summary>
    Public Sub WalkCustomerRet(ByVal CustomerRet As XmlNode, ByVal _customerList As List(Of Customer))
        Try
            '20210602- added cancel 
            If gCancel Then Exit Sub

            ' A Nothing node is ignored, and nothing is added to the list.
            If CustomerRet Is Nothing Then
                Exit Sub
            End If

            ' Every child list filled below hangs off this one object, so it is appended to
            ' _customerList only after all of them are built.
            Dim tCustomer As New Customer
            With tCustomer
                'ListID
                If CustomerRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    ' ListID must be set before the child loops further down, because they copy
                    ' .ListID into each child's PARENT_IDKEY. Without it, the children would carry
                    ' the default value instead.
                    .ListID = CustomerRet.SelectSingleNode("./ListID").InnerText
                End If
                'TimeCreated
                If CustomerRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' Customer times and job dates pass through DateTimeFromQBToDB. Contact times and note
                    ' dates further down are kept as the raw response text.
                    .TimeCreated = DateTimeFromQBToDB(CustomerRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                'TimeModified
                If CustomerRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(CustomerRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                'EditSequence
                If CustomerRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    ' EditSequence is copied as the raw response text, with no conversion.
                    .EditSequence = CustomerRet.SelectSingleNode("./EditSequence").InnerText
                End If
                'Name
                If CustomerRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = CustomerRet.SelectSingleNode("./Name").InnerText
                End If
                'FullName
                If CustomerRet.SelectSingleNode("./FullName") IsNot Nothing Then
                    .FullName = CustomerRet.SelectSingleNode("./FullName").InnerText
                End If
                'IsActive
                If CustomerRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    ' Under Option Strict Off, this InnerText string is assigned to IsActive
                    ' whatever that property's type is. For a non-String property the value is
                    ' converted at run time, and text that cannot be converted throws, which drops
                    ' this customer in the Catch.
                    .IsActive = CustomerRet.SelectSingleNode("./IsActive").InnerText
                End If
                '"./ClassRef"
                If CustomerRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                        ' Reference blocks follow one pattern: the parent element is checked
                        ' first, then ListID and FullName separately. Either part can be missing
                        ' without affecting the other.
                        .ClassRef_ListID = CustomerRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                        .ClassRef_FullName = CustomerRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If
                End If
                '"./ParentRef"
                If CustomerRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then
                        ' ParentRef is copied as plain ListID and FullName text. No lookup of the
                        ' parent customer happens here.
                        .ParentRef_ListID = CustomerRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then
                        .ParentRef_FullName = CustomerRet.SelectSingleNode("./ParentRef/FullName").InnerText
                    End If
                End If
                'Sublevel
                If CustomerRet.SelectSingleNode("./Sublevel") IsNot Nothing Then
                    ' Sublevel is assigned from text like the other fields, so the same run-time
                    ' conversion applies if the property is numeric.
                    .Sublevel = CustomerRet.SelectSingleNode("./Sublevel").InnerText
                End If
                'CompanyName
                If CustomerRet.SelectSingleNode("./CompanyName") IsNot Nothing Then
                    .CompanyName = CustomerRet.SelectSingleNode("./CompanyName").InnerText
                End If
                'Salutation
                If CustomerRet.SelectSingleNode("./Salutation") IsNot Nothing Then
                    .Salutation = CustomerRet.SelectSingleNode("./Salutation").InnerText
                End If
                'FirstName
                If CustomerRet.SelectSingleNode("./FirstName") IsNot Nothing Then
                    .FirstName = CustomerRet.SelectSingleNode("./FirstName").InnerText
                End If
                'MiddleName
                If CustomerRet.SelectSingleNode("./MiddleName") IsNot Nothing Then
                    .MiddleName = CustomerRet.SelectSingleNode("./MiddleName").InnerText
                End If
                'LastName
                If CustomerRet.SelectSingleNode("./LastName") IsNot Nothing Then
                    .LastName = CustomerRet.SelectSingleNode("./LastName").InnerText
                End If
                'Suffix
                If CustomerRet.SelectSingleNode("./Suffix") IsNot Nothing Then
                    .Suffix = CustomerRet.SelectSingleNode("./Suffix").InnerText
                End If
                '"./BillAddress"
                If CustomerRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    'Addr1
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then
                        ' The five BillAddress address lines map one-to-one to five separate
                        ' properties. A missing line leaves its property unchanged rather than
                        ' shifting the later lines up.
                        .BillAddress_Addr1 = CustomerRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    End If
                    'Addr2
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then
                        .BillAddress_Addr2 = CustomerRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    End If
                    'Addr3
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then
                        .BillAddress_Addr3 = CustomerRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    End If
                    'Addr4
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then
                        .BillAddress_Addr4 = CustomerRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    End If
                    'Addr5
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then
                        .BillAddress_Addr5 = CustomerRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    End If
                    'City
                    If CustomerRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then
                        .BillAddress_City = CustomerRet.SelectSingleNode("./BillAddress/City").InnerText
                    End If
                    'State
                    If CustomerRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then
                        .BillAddress_State = CustomerRet.SelectSingleNode("./BillAddress/State").InnerText
                    End If
                    'PostalCode
                    If CustomerRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then
                        .BillAddress_PostalCode = CustomerRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    End If
                    'Country
                    If CustomerRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then
                        .BillAddress_Country = CustomerRet.SelectSingleNode("./BillAddress/Country").InnerText
                    End If
                    'Note
                    If CustomerRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then
                        ' The address Note goes to BillAddress_Note. It has nothing to do with the
                        ' customer's Notes field further down.
                        .BillAddress_Note = CustomerRet.SelectSingleNode("./BillAddress/Note").InnerText
                    End If
                End If
                '"./ShipAddress"
                If CustomerRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    'Addr1
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then
                        ' ShipAddress is the customer's single shipping address, copied into the
                        ' ShipAddress_ properties with the same layout as BillAddress. The
                        ' repeating ShipToAddress elements are handled separately further down.
                        .ShipAddress_Addr1 = CustomerRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    End If
                    'Addr2
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then
                        .ShipAddress_Addr2 = CustomerRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    End If
                    'Addr3
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then
                        .ShipAddress_Addr3 = CustomerRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    End If
                    'Addr4
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then
                        .ShipAddress_Addr4 = CustomerRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    End If
                    'Addr5
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then
                        .ShipAddress_Addr5 = CustomerRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    End If
                    'City
                    If CustomerRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then
                        .ShipAddress_City = CustomerRet.SelectSingleNode("./ShipAddress/City").InnerText
                    End If
                    'State
                    If CustomerRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then
                        .ShipAddress_State = CustomerRet.SelectSingleNode("./ShipAddress/State").InnerText
                    End If
                    'PostalCode
                    If CustomerRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then
                        .ShipAddress_PostalCode = CustomerRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    End If
                    'Country
                    If CustomerRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then
                        .ShipAddress_Country = CustomerRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    End If
                    'Note
                    If CustomerRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then
                        .ShipAddress_Note = CustomerRet.SelectSingleNode("./ShipAddress/Note").InnerText
                    End If
                End If
                'Phone
                If CustomerRet.SelectSingleNode("./Phone") IsNot Nothing Then
                    ' Phone, Mobile, Pager, AltPhone, Fax and Email are copied exactly as the
                    ' response gives them, with no formatting.
                    .Phone = CustomerRet.SelectSingleNode("./Phone").InnerText
                End If
                'Mobile
                If CustomerRet.SelectSingleNode("./Mobile") IsNot Nothing Then
                    .Mobile = CustomerRet.SelectSingleNode("./Mobile").InnerText
                End If
                'Pager
                If CustomerRet.SelectSingleNode("./Pager") IsNot Nothing Then
                    .Pager = CustomerRet.SelectSingleNode("./Pager").InnerText
                End If
                'AltPhone
                If CustomerRet.SelectSingleNode("./AltPhone") IsNot Nothing Then
                    .AltPhone = CustomerRet.SelectSingleNode("./AltPhone").InnerText
                End If
                'Fax
                If CustomerRet.SelectSingleNode("./Fax") IsNot Nothing Then
                    .Fax = CustomerRet.SelectSingleNode("./Fax").InnerText
                End If
                'Email
                If CustomerRet.SelectSingleNode("./Email") IsNot Nothing Then
                    .Email = CustomerRet.SelectSingleNode("./Email").InnerText
                End If
                'Contact
                If CustomerRet.SelectSingleNode("./Contact") IsNot Nothing Then
                    ' Contact is a single text field here. The structured contact records come
                    ' from the ContactsRet elements further down.
                    .Contact = CustomerRet.SelectSingleNode("./Contact").InnerText
                End If
                'AltContact
                If CustomerRet.SelectSingleNode("./AltContact") IsNot Nothing Then
                    .AltContact = CustomerRet.SelectSingleNode("./AltContact").InnerText
                End If
                '"./CustomerTypeRef"
                If CustomerRet.SelectSingleNode("./CustomerTypeRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./CustomerTypeRef/ListID") IsNot Nothing Then
                        .CustomerTypeRef_ListID = CustomerRet.SelectSingleNode("./CustomerTypeRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./CustomerTypeRef/FullName") IsNot Nothing Then
                        .CustomerTypeRef_FullName = CustomerRet.SelectSingleNode("./CustomerTypeRef/FullName").InnerText
                    End If
                End If
                '"./TermsRef"
                If CustomerRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then
                        .TermsRef_ListID = CustomerRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then
                        .TermsRef_FullName = CustomerRet.SelectSingleNode("./TermsRef/FullName").InnerText
                    End If
                End If
                '"./SalesRepRef"
                If CustomerRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then
                        .SalesRepRef_ListID = CustomerRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then
                        .SalesRepRef_FullName = CustomerRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                    End If
                End If
                'Balance
                If CustomerRet.SelectSingleNode("./Balance") IsNot Nothing Then
                    ' Balance and TotalBalance are copied from text. If the properties are
                    ' numeric, the conversion follows the current culture's number format.
                    .Balance = CustomerRet.SelectSingleNode("./Balance").InnerText
                End If
                '"./TotalBalance"
                If CustomerRet.SelectSingleNode("./TotalBalance") IsNot Nothing Then
                    .TotalBalance = CustomerRet.SelectSingleNode("./TotalBalance").InnerText
                End If

                '"./SalesTaxCodeRef"
                If CustomerRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                        .SalesTaxCodeRef_ListID = CustomerRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                        .SalesTaxCodeRef_FullName = CustomerRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    End If
                End If
                '"./ItemSalesTaxRef"
                If CustomerRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then
                        .ItemSalesTaxRef_ListID = CustomerRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then
                        .ItemSalesTaxRef_FullName = CustomerRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                    End If
                End If
                'SalesTaxCountry
                If CustomerRet.SelectSingleNode("./SalesTaxCountry") IsNot Nothing Then
                    .SalesTaxCountry = CustomerRet.SelectSingleNode("./SalesTaxCountry").InnerText
                End If

                'ResaleNumber
                If CustomerRet.SelectSingleNode("./ResaleNumber") IsNot Nothing Then
                    .ResaleNumber = CustomerRet.SelectSingleNode("./ResaleNumber").InnerText
                End If
                'AccountNumber
                If CustomerRet.SelectSingleNode("./AccountNumber") IsNot Nothing Then
                    .AccountNumber = CustomerRet.SelectSingleNode("./AccountNumber").InnerText
                End If
                'CreditLimit
                If CustomerRet.SelectSingleNode("./CreditLimit") IsNot Nothing Then
                    .CreditLimit = CustomerRet.SelectSingleNode("./CreditLimit").InnerText
                End If
                '"./PreferredPaymentMethodRef"
                If CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/ListID") IsNot Nothing Then
                        ' The XML element is named PreferredPaymentMethodRef, but the properties
                        ' are named PFDPaymentMethodRef_. Renaming either side means updating both
                        ' the path and the property here.
                        .PFDPaymentMethodRef_ListID = CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/FullName") IsNot Nothing Then
                        .PFDPaymentMethodRef_FullName = CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/FullName").InnerText
                    End If
                End If
                'CreditCardNumber
                If CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardNumber") IsNot Nothing Then
                    ' Unlike the reference blocks, CreditCardInfo has no separate parent check.
                    ' The full path returns Nothing when CreditCardInfo is absent, so each field
                    ' is simply skipped.
                    .CreditCardNumber = CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardNumber").InnerText
                End If
                'ExpirationMonth
                If CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationMonth") IsNot Nothing Then
                    .ExpirationMonth = CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationMonth").InnerText
                End If
                'ExpirationYear
                If CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationYear") IsNot Nothing Then
                    .ExpirationYear = CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationYear").InnerText
                End If
                'NameOnCard
                If CustomerRet.SelectSingleNode("./CreditCardInfo/NameOnCard") IsNot Nothing Then
                    .NameOnCard = CustomerRet.SelectSingleNode("./CreditCardInfo/NameOnCard").InnerText
                End If
                'CreditCardAddress
                If CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardAddress") IsNot Nothing Then
                    .CreditCardAddress = CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardAddress").InnerText
                End If
                'CreditCardPostalCode
                If CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardPostalCode") IsNot Nothing Then
                    .CreditCardPostalCode = CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardPostalCode").InnerText
                End If
                'JobStatus
                If CustomerRet.SelectSingleNode("./JobStatus") IsNot Nothing Then
                    ' JobStatus is kept as text. The job dates that follow go through
                    ' DateTimeFromQBToDB like the customer times.
                    .JobStatus = CustomerRet.SelectSingleNode("./JobStatus").InnerText
                End If
                'JobStartDate
                If CustomerRet.SelectSingleNode("./JobStartDate") IsNot Nothing Then
                    .JobStartDate = DateTimeFromQBToDB(CustomerRet.SelectSingleNode("./JobStartDate").InnerText)
                End If
                'JobProjectedEndDate
                If CustomerRet.SelectSingleNode("./JobProjectedEndDate") IsNot Nothing Then
                    .JobProjectedEndDate = DateTimeFromQBToDB(CustomerRet.SelectSingleNode("./JobProjectedEndDate").InnerText)
                End If
                'JobEndDate
                If CustomerRet.SelectSingleNode("./JobEndDate") IsNot Nothing Then
                    .JobEndDate = DateTimeFromQBToDB(CustomerRet.SelectSingleNode("./JobEndDate").InnerText)
                End If
                'JobDesc
                If CustomerRet.SelectSingleNode("./JobDesc") IsNot Nothing Then
                    ' JobDesc is copied as plain text.
                    .JobDesc = CustomerRet.SelectSingleNode("./JobDesc").InnerText
                End If
                '"./JobTypeRef"
                If CustomerRet.SelectSingleNode("./JobTypeRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./JobTypeRef/ListID") IsNot Nothing Then
                        .JobTypeRef_ListID = CustomerRet.SelectSingleNode("./JobTypeRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./JobTypeRef/FullName") IsNot Nothing Then
                        .JobTypeRef_FullName = CustomerRet.SelectSingleNode("./JobTypeRef/FullName").InnerText
                    End If
                End If
                'Notes
                If CustomerRet.SelectSingleNode("./Notes") IsNot Nothing Then
                    ' Notes is the single notes field. The dated entries from AdditionalNotesRet
                    ' fill a separate list at the end.
                    .Notes = CustomerRet.SelectSingleNode("./Notes").InnerText
                End If
                '"./PriceLevelRef"
                If CustomerRet.SelectSingleNode("./PriceLevelRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./PriceLevelRef/ListID") IsNot Nothing Then
                        .PriceLevelRef_ListID = CustomerRet.SelectSingleNode("./PriceLevelRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./PriceLevelRef/FullName") IsNot Nothing Then
                        .PriceLevelRef_FullName = CustomerRet.SelectSingleNode("./PriceLevelRef/FullName").InnerText
                    End If
                End If
                'TaxRegistrationNumber
                If CustomerRet.SelectSingleNode("./TaxRegistrationNumber") IsNot Nothing Then
                    ' TaxRegistrationNumber is copied as plain text.
                    .TaxRegistrationNumber = CustomerRet.SelectSingleNode("./TaxRegistrationNumber").InnerText
                End If
                '"./CurrencyRef"
                If CustomerRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    'ListID
                    If CustomerRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then
                        .CurrencyRef_ListID = CustomerRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    'FullName
                    If CustomerRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then
                        .CurrencyRef_FullName = CustomerRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If
                'DeliveryMethod
                If CustomerRet.SelectSingleNode("./DeliveryMethod") IsNot Nothing Then
                    ' DeliveryMethod and PreferredDeliveryMethod are read from two different
                    ' elements into two different properties.
                    .DeliveryMethod = CustomerRet.SelectSingleNode("./DeliveryMethod").InnerText
                End If
                'JobTitle
                If CustomerRet.SelectSingleNode("./JobTitle") IsNot Nothing Then
                    .JobTitle = CustomerRet.SelectSingleNode("./JobTitle").InnerText
                End If
                'Cc
                If CustomerRet.SelectSingleNode("./Cc") IsNot Nothing Then
                    .Cc = CustomerRet.SelectSingleNode("./Cc").InnerText
                End If
                'PreferredDeliveryMethod
                If CustomerRet.SelectSingleNode("./PreferredDeliveryMethod") IsNot Nothing Then
                    .PreferredDeliveryMethod = CustomerRet.SelectSingleNode("./PreferredDeliveryMethod").InnerText
                End If
                'ExternalGUID
                If CustomerRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    ' ExternalGUID is copied as text, with no parsing.
                    .ExternalGUID = CustomerRet.SelectSingleNode("./ExternalGUID").InnerText
                End If
                '"./DataExtRet"
                Dim dataextList As XmlNodeList
                ' SelectNodes collects every DataExtRet child of this customer, so several
                ' custom-field entries can arrive together.
                dataextList = CustomerRet.SelectNodes("./DataExtRet")
                If dataextList IsNot Nothing Then
                    ' The DataExtRet nodes are passed together with the table name and all fifteen
                    ' custom-field properties, and SetCustomFieldByTableNameQB decides which field
                    ' each entry fills. If its parameters are ByRef, VB copies their final values
                    ' back into these properties after the call returns.
                    SetCustomFieldByTableNameQB(TableNameQB, dataextList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                ' gSupportSubTablesPopulate gates only the ShipToAddress list. Additional
                ' contacts, contacts and notes below are built regardless of this flag.
                If gSupportSubTablesPopulate Then
                    '"./ShipToAddress"
                    Dim ShipToAddressList As XmlNodeList
                    ' Each ShipToAddress element becomes one ShipToAddressRet in the customer's
                    ' shipToAddressRetList. With no such elements, the loop does not run.
                    ShipToAddressList = CustomerRet.SelectNodes("./ShipToAddress")
                    If ShipToAddressList IsNot Nothing Then
                        Dim ctr As Integer = 0
                        Dim tShipToAddressRet As New ShipToAddressRet
                        For ctr = 0 To ShipToAddressList.Count - 1
                            ' A fresh object is created on each pass. Reusing one instance would
                            ' put the same object in the list repeatedly, and every entry would
                            ' end up holding the last address's values.
                            tShipToAddressRet = New ShipToAddressRet
                            Dim tShipToAddress As XmlNode = ShipToAddressList.Item(ctr)
                            With tShipToAddressRet
                                'Name
                                If tShipToAddress.SelectSingleNode("./Name") IsNot Nothing Then
                                    .Name = tShipToAddress.SelectSingleNode("./Name").InnerText
                                End If
                                'Addr1
                                If tShipToAddress.SelectSingleNode("./Addr1") IsNot Nothing Then
                                    .Addr1 = tShipToAddress.SelectSingleNode("./Addr1").InnerText
                                End If
                                'Addr2
                                If tShipToAddress.SelectSingleNode("./Addr2") IsNot Nothing Then
                                    .Addr2 = tShipToAddress.SelectSingleNode("./Addr2").InnerText
                                End If
                                'Addr3
                                If tShipToAddress.SelectSingleNode("./Addr3") IsNot Nothing Then
                                    .Addr3 = tShipToAddress.SelectSingleNode("./Addr3").InnerText
                                End If
                                'Addr4
                                If tShipToAddress.SelectSingleNode("./Addr4") IsNot Nothing Then
                                    .Addr4 = tShipToAddress.SelectSingleNode("./Addr4").InnerText
                                End If
                                'Addr5
                                If tShipToAddress.SelectSingleNode("./Addr5") IsNot Nothing Then
                                    .Addr5 = tShipToAddress.SelectSingleNode("./Addr5").InnerText
                                End If
                                'City
                                If tShipToAddress.SelectSingleNode("./City") IsNot Nothing Then
                                    .City = tShipToAddress.SelectSingleNode("./City").InnerText
                                End If
                                'State
                                If tShipToAddress.SelectSingleNode("./State") IsNot Nothing Then
                                    .State = tShipToAddress.SelectSingleNode("./State").InnerText
                                End If
                                'PostalCode
                                If tShipToAddress.SelectSingleNode("./PostalCode") IsNot Nothing Then
                                    .PostalCode = tShipToAddress.SelectSingleNode("./PostalCode").InnerText
                                End If
                                'Country
                                If tShipToAddress.SelectSingleNode("./Country") IsNot Nothing Then
                                    .Country = tShipToAddress.SelectSingleNode("./Country").InnerText
                                End If
                                'Note
                                If tShipToAddress.SelectSingleNode("./Note") IsNot Nothing Then
                                    ' The XML element Note is stored in the property Notes.
                                    .Notes = tShipToAddress.SelectSingleNode("./Note").InnerText
                                End If
                                'DefaultShipTo
                                If tShipToAddress.SelectSingleNode("./DefaultShipTo") IsNot Nothing Then
                                    ' DefaultShipTo is copied from text like the other fields, so
                                    ' the same run-time conversion applies if the property is
                                    ' Boolean.
                                    .DefaultShipTo = tShipToAddress.SelectSingleNode("./DefaultShipTo").InnerText
                                End If
                            End With
                            ' After the inner End With, a leading dot refers to the customer
                            ' again. So .ListID here is the customer's ListID, becoming this
                            ' address's PARENT_IDKEY.
                            tShipToAddressRet.PARENT_IDKEY = .ListID
                            ' SeqNum is the one-based position in document order: for example, the
                            ' third ShipToAddress element gets SeqNum 3.
                            tShipToAddressRet.SeqNum = ctr + 1
                            ' List order matches the document order of the ShipToAddress elements.
                            .shipToAddressRetList.Add(tShipToAddressRet)
                        Next
                    End If
                End If
                '"./AdditionalContactRef"
                Dim additionalcontactsList As XmlNodeList
                ' AdditionalContactRef elements directly under the customer become the customer's
                ' own additionalContactList. Those nested under a ContactsRet are handled inside
                ' the contacts loop.
                additionalcontactsList = CustomerRet.SelectNodes("./AdditionalContactRef")
                If additionalcontactsList IsNot Nothing Then
                    Dim actr As Integer = 0
                    Dim tAdditionalContact As New AdditionalContact
                    For actr = 0 To additionalcontactsList.Count - 1
                        ' A new AdditionalContact is created on each pass so that each list entry
                        ' is a distinct object.
                        tAdditionalContact = New AdditionalContact
                        Dim tAdditionalContactNode As XmlNode = additionalcontactsList.Item(actr)
                        With tAdditionalContact
                            'ContactName
                            If tAdditionalContactNode.SelectSingleNode("./ContactName") IsNot Nothing Then
                                ' Each entry is a ContactName and ContactValue pair, both copied
                                ' as plain text.
                                .ContactName = tAdditionalContactNode.SelectSingleNode("./ContactName").InnerText
                            End If
                            'ContactValue
                            If tAdditionalContactNode.SelectSingleNode("./ContactValue") IsNot Nothing Then
                                .ContactValue = tAdditionalContactNode.SelectSingleNode("./ContactValue").InnerText
                            End If
                        End With
                        ' The key comes from the customer's ListID, so these entries link to the
                        ' customer and not to any contact record.
                        tAdditionalContact.PARENT_IDKEY = .ListID
                        ' SeqNum restarts at 1 for each customer: the first AdditionalContactRef
                        ' gets 1, the second gets 2.
                        tAdditionalContact.SeqNum = actr + 1
                        .additionalContactList.Add(tAdditionalContact)
                    Next
                End If
                '"./ContactsRet"
                Dim contactsList As XmlNodeList
                ' Each ContactsRet element becomes one ContactsRet object in contactsRetList,
                ' along with its own list of additional contacts.
                contactsList = CustomerRet.SelectNodes("./ContactsRet")
                If contactsList IsNot Nothing Then
                    Dim ectr As Integer = 0
                    Dim tContactsRet As New ContactsRet
                    For ectr = 0 To contactsList.Count - 1
                        ' A fresh ContactsRet is created on each pass, so contacts do not share
                        ' fields or child lists.
                        tContactsRet = New ContactsRet
                        Dim tContactsRetNode As XmlNode = contactsList.Item(ectr)
                        With tContactsRet
                            'ListID
                            If tContactsRetNode.SelectSingleNode("./ListID") IsNot Nothing Then
                                ' The contact's own ListID is set here, before its nested
                                ' additional contacts are read. Those take this value as their
                                ' PARENT_IDKEY.
                                .ListID = tContactsRetNode.SelectSingleNode("./ListID").InnerText
                            End If
                            'TimeCreated
                            If tContactsRetNode.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                                ' Stored as raw text, without the DateTimeFromQBToDB conversion used for the
                                ' customer's own times.
                                .TimeCreated = tContactsRetNode.SelectSingleNode("./TimeCreated").InnerText
                            End If
                            'TimeModified
                            If tContactsRetNode.SelectSingleNode("./TimeModified") IsNot Nothing Then
                                .TimeModified = tContactsRetNode.SelectSingleNode("./TimeModified").InnerText
                            End If
                            'EditSequence
                            If tContactsRetNode.SelectSingleNode("./EditSequence") IsNot Nothing Then
                                ' A contact's EditSequence is kept separately from the customer's
                                ' EditSequence read above.
                                .EditSequence = tContactsRetNode.SelectSingleNode("./EditSequence").InnerText
                            End If
                            'Contact
                            If tContactsRetNode.SelectSingleNode("./Contact") IsNot Nothing Then
                                .Contact = tContactsRetNode.SelectSingleNode("./Contact").InnerText
                            End If
                            'Salutation
                            If tContactsRetNode.SelectSingleNode("./Salutation") IsNot Nothing Then
                                .Salutation = tContactsRetNode.SelectSingleNode("./Salutation").InnerText
                            End If
                            'FirstName
                            If tContactsRetNode.SelectSingleNode("./FirstName") IsNot Nothing Then
                                .FirstName = tContactsRetNode.SelectSingleNode("./FirstName").InnerText
                            End If
                            'MiddleName
                            If tContactsRetNode.SelectSingleNode("./MiddleName") IsNot Nothing Then
                                .MiddleName = tContactsRetNode.SelectSingleNode("./MiddleName").InnerText
                            End If
                            'LastName
                            If tContactsRetNode.SelectSingleNode("./LastName") IsNot Nothing Then
                                .LastName = tContactsRetNode.SelectSingleNode("./LastName").InnerText
                            End If
                            'JobTitle
                            If tContactsRetNode.SelectSingleNode("./JobTitle") IsNot Nothing Then
                                .JobTitle = tContactsRetNode.SelectSingleNode("./JobTitle").InnerText
                            End If

                            '"./ AdditionalContactRef"
                            Dim additionalcontactsList_SUB As XmlNodeList
                            ' The path is relative to the contact node, so only
                            ' AdditionalContactRef elements inside this ContactsRet are collected.
                            additionalcontactsList_SUB = tContactsRetNode.SelectNodes("./AdditionalContactRef")
                            If additionalcontactsList_SUB IsNot Nothing Then
                                Dim actr_S As Integer = 0
                                Dim tAdditionalContact_SUB As New AdditionalContact
                                For actr_S = 0 To additionalcontactsList_SUB.Count - 1
                                    ' A fresh object on each pass keeps each nested entry distinct
                                    ' in the contact's list.
                                    tAdditionalContact_SUB = New AdditionalContact
                                    Dim tAdditionalContactNode_SUB As XmlNode = additionalcontactsList_SUB.Item(actr_S)
                                    With tAdditionalContact_SUB
                                        'ContactName
                                        If tAdditionalContactNode_SUB.SelectSingleNode("./ContactName") IsNot Nothing Then
                                            .ContactName = tAdditionalContactNode_SUB.SelectSingleNode("./ContactName").InnerText
                                        End If
                                        'ContactValue
                                        If tAdditionalContactNode_SUB.SelectSingleNode("./ContactValue") IsNot Nothing Then
                                            .ContactValue = tAdditionalContactNode_SUB.SelectSingleNode("./ContactValue").InnerText
                                        End If
                                    End With
                                    ' tContactsRet.ListID is the contact's ListID, read earlier in
                                    ' this With block. These nested entries therefore key to the
                                    ' contact, one level below the customer.
                                    tAdditionalContact_SUB.PARENT_IDKEY = tContactsRet.ListID
                                    ' Numbering restarts at 1 within each contact. For example, a
                                    ' contact's second AdditionalContactRef gets SeqNum 2,
                                    ' whatever the customer-level entries are numbered.
                                    tAdditionalContact_SUB.SeqNum = actr_S + 1
                                    ' The entry goes into the contact's own list, not the
                                    ' customer's additionalContactList.
                                    tContactsRet.additionalContactList.Add(tAdditionalContact_SUB)
                                Next
                            End If
                        End With

                        ' Once the contact's With block has ended, .ListID is the customer's
                        ' ListID again, so the contact links to its customer.
                        tContactsRet.PARENT_IDKEY = .ListID
                        ' Contacts are numbered from 1 in document order, separately from the
                        ' other child lists.
                        tContactsRet.SeqNum = ectr + 1
                        .contactsRetList.Add(tContactsRet)
                    Next
                End If
                '"./AdditionalNotesRet"
                Dim additionalnotesRetList As XmlNodeList
                ' Each AdditionalNotesRet element becomes one AdditionalNotesRet in the customer's
                ' additionalNotesRetList.
                additionalnotesRetList = CustomerRet.SelectNodes("./AdditionalNotesRet")
                If additionalnotesRetList IsNot Nothing Then
                    Dim nctr As Integer = 0
                    Dim tAdditionalNotesRet As New AdditionalNotesRet
                    For nctr = 0 To additionalnotesRetList.Count - 1
                        ' A new note object is created on each pass so entries do not overwrite
                        ' each other.
                        tAdditionalNotesRet = New AdditionalNotesRet
                        Dim tAdditionalNotesRetNode As XmlNode = additionalnotesRetList.Item(nctr)
                        With tAdditionalNotesRet
                            'NoteID
                            If tAdditionalNotesRetNode.SelectSingleNode("./NoteID") IsNot Nothing Then
                                ' NoteID is copied as text.
                                .NoteID = tAdditionalNotesRetNode.SelectSingleNode("./NoteID").InnerText
                            End If
                            'Date
                            If tAdditionalNotesRetNode.SelectSingleNode("./Date") IsNot Nothing Then
                                ' The XML element Date is stored in the property DateNote, and the
                                ' XML element Note in the property Notes.
                                .DateNote = tAdditionalNotesRetNode.SelectSingleNode("./Date").InnerText
                            End If
                            'Note
                            If tAdditionalNotesRetNode.SelectSingleNode("./Note") IsNot Nothing Then
                                .Notes = tAdditionalNotesRetNode.SelectSingleNode("./Note").InnerText
                            End If
                        End With
                        ' Notes link to the customer through its ListID and are numbered from 1 in
                        ' document order.
                        tAdditionalNotesRet.PARENT_IDKEY = .ListID
                        tAdditionalNotesRet.SeqNum = nctr + 1
                        .additionalNotesRetList.Add(tAdditionalNotesRet)
                    Next
                End If

            End With

            ' This line is reached only if every step above succeeded. An exception anywhere in
            ' the copy leaves this customer out, while the caller's loop continues with the next
            ' record.
            _customerList.Add(tCustomer)
        Catch ex As Exception
            ' Logs the stack trace and message for this record. The failed customer is not added.
            glog.LogEntry(gError, "Trace:" & ex.StackTrace & ". " & ex.Message, "IxlaTraDesktop", False)
            ' Records the failure against the table name and this method's name.
            NewError(TableNameQB, "WalkCustomerRet", ex.Message, "")
        End Try
    End Sub

#End Region
#End Region


End Class
