' Vendor records are pulled out of an XML response and turned into Vendor objects appended to a
' caller-supplied list. WalkVendorQueryRs loads the XML, picks the Add, Mod or Query response
' root, stores the first one in gResponseNode and, if the status code is non-negative, hands each
' VendorRet element to WalkVendorRet. WalkVendorRet copies the optional scalar fields and then
' builds the child lists for custom fields, additional contacts, contacts, notes and prefill
' accounts, keying each child to its parent ListID. The shared gCancel flag is polled before and
' during the walk, so a cancel stops work between records and keeps the vendors already added.
Imports System.Xml
Partial Public Class Vendors

    ''' <summary>
    ''' The response text comes from _Response when given, otherwise from gResponse. _AddRs and
    ''' _ModRs choose which root element to look for, and if both are True the Add root wins because
    ''' it is tested first. Parsed vendors are appended to _vendorList, which is never cleared here,
    ''' so repeated calls accumulate records.
    ''' </summary>
    Public Sub WalkVendorQueryRs(_vendorList As List(Of Vendor), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel Then Exit Sub
            Dim xmlDoc As New XmlDocument
            ' In Visual Basic a Nothing string compares equal to "", so passing Nothing also falls
            ' through to gResponse.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                'use if gResponse has the response XML
                xmlDoc.LoadXml(gResponse)
            End If

            ' With neither flag set the Query root is used, so a caller that passes Add or Mod XML
            ' without the matching flag finds no root, and the walk adds nothing.
            Dim RootNodeList As XmlNodeList
            If _AddRs = True Then
                RootNodeList = xmlDoc.GetElementsByTagName("VendorAddRs")
            ElseIf _ModRs = True Then
                RootNodeList = xmlDoc.GetElementsByTagName("VendorModRs")
            Else
                RootNodeList = xmlDoc.GetElementsByTagName("VendorQueryRs")
            End If

            'use if you only need the first response
            If RootNodeList.Count > 0 Then
                gResponseNode = RootNodeList.Item(0)
                ' Records are walked only when the status code converts to zero or above. A
                ' negative code skips the walk. A value that cannot be converted throws, and the
                ' Catch below logs it.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    'This is used to walk a Vendor Add, Mod or Query response.  It calls WalkVendorRet for each Vendor record returned by the response.
                    Dim VendorRetNodeList As XmlNodeList = gResponseNode.SelectNodes("//VendorRet")
                    ' Because the XPath starts with //, the search runs from the document root
                    ' rather than from gResponseNode, so every VendorRet anywhere in the loaded
                    ' XML is walked, in document order.
                    For r As Integer = 0 To VendorRetNodeList.Count - 1
                        ' The cancel check sits between records, so vendors appended before the
                        ' cancel stay in _vendorList.
                        If gCancel = True Then Exit Sub
                        Dim VendorRetNode As XmlNode = VendorRetNodeList.Item(r)
                        ' WalkVendorRet traps its own exceptions, so a vendor that fails to parse
                        ' is left out of the list and the loop goes on with the next record.
                        WalkVendorRet(VendorRetNode, _vendorList)
                    Next
                End If
            End If
        Catch ex As Exception
            ' This handler catches failures that happen before or around the loop, such as
            ' malformed XML in LoadXml or a bad status code. The error is both logged and recorded
            ' through NewError under this method's name.
            glog.LogEntry(gError, "Error Parsing Vendor Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkVendorQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Vendor from a VendorRet node and appends it to _vendorList only after every field
    ''' and child list has been filled. If any step throws, the half-built Vendor is dropped and the
    ''' error is logged instead. A Nothing node or a set cancel flag returns without adding
    ''' anything.
    ''' </summary>
    Public Sub WalkVendorRet(VendorRet As XmlNode, _vendorList As List(Of Vendor))
        Try
            If gCancel Then Exit Sub

            'This is used to walk a Vendor Return from a response.  It is called from WalkVendorQueryRs and fills the Vendor object with values from the XML

            If VendorRet Is Nothing Then Exit Sub
            Dim _Vendor As New Vendor
            With _Vendor
                ' Each field follows the same pattern: the child element is looked up relative to
                ' VendorRet, and the property is set only when the element exists, so an absent
                ' element leaves the property at its initial value. ListID is read first because
                ' every child list below copies it as PARENT_IDKEY.
                If VendorRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = VendorRet.SelectSingleNode("./ListID").InnerText
                ' Vendor times go through DateTimeFromQBToDB. The contact times further down are stored as
                ' raw text, so the two are not in the same form.
                If VendorRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(VendorRet.SelectSingleNode("./TimeCreated").InnerText)
                If VendorRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(VendorRet.SelectSingleNode("./TimeModified").InnerText)
                ' EditSequence is kept exactly as received, as text.
                If VendorRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = VendorRet.SelectSingleNode("./EditSequence").InnerText
                If VendorRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = VendorRet.SelectSingleNode("./Name").InnerText
                ' Like most fields here, IsActive is assigned the raw InnerText, for example
                ' "true". Any conversion depends on the property's declared type.
                If VendorRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = VendorRet.SelectSingleNode("./IsActive").InnerText
                If VendorRet.SelectSingleNode("./CompanyName") IsNot Nothing Then .CompanyName = VendorRet.SelectSingleNode("./CompanyName").InnerText
                If VendorRet.SelectSingleNode("./Salutation") IsNot Nothing Then .Salutation = VendorRet.SelectSingleNode("./Salutation").InnerText
                If VendorRet.SelectSingleNode("./FirstName") IsNot Nothing Then .FirstName = VendorRet.SelectSingleNode("./FirstName").InnerText
                If VendorRet.SelectSingleNode("./MiddleName") IsNot Nothing Then .MiddleName = VendorRet.SelectSingleNode("./MiddleName").InnerText
                If VendorRet.SelectSingleNode("./LastName") IsNot Nothing Then .LastName = VendorRet.SelectSingleNode("./LastName").InnerText
                ' The parent check skips all ten child lookups when the vendor has no address. The
                ' child paths are full relative paths, so the check only saves work and does not
                ' change which values are read.
                If VendorRet.SelectSingleNode("./VendorAddress") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./VendorAddress/Addr1") IsNot Nothing Then .VendorAddress_Addr1 = VendorRet.SelectSingleNode("./VendorAddress/Addr1").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/Addr2") IsNot Nothing Then .VendorAddress_Addr2 = VendorRet.SelectSingleNode("./VendorAddress/Addr2").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/Addr3") IsNot Nothing Then .VendorAddress_Addr3 = VendorRet.SelectSingleNode("./VendorAddress/Addr3").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/Addr4") IsNot Nothing Then .VendorAddress_Addr4 = VendorRet.SelectSingleNode("./VendorAddress/Addr4").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/Addr5") IsNot Nothing Then .VendorAddress_Addr5 = VendorRet.SelectSingleNode("./VendorAddress/Addr5").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/City") IsNot Nothing Then .VendorAddress_City = VendorRet.SelectSingleNode("./VendorAddress/City").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/State") IsNot Nothing Then .VendorAddress_State = VendorRet.SelectSingleNode("./VendorAddress/State").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/PostalCode") IsNot Nothing Then .VendorAddress_PostalCode = VendorRet.SelectSingleNode("./VendorAddress/PostalCode").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/Country") IsNot Nothing Then .VendorAddress_Country = VendorRet.SelectSingleNode("./VendorAddress/Country").InnerText
                    If VendorRet.SelectSingleNode("./VendorAddress/Note") IsNot Nothing Then .VendorAddress_Note = VendorRet.SelectSingleNode("./VendorAddress/Note").InnerText
                End If
                If VendorRet.SelectSingleNode("./Phone") IsNot Nothing Then .Phone = VendorRet.SelectSingleNode("./Phone").InnerText
                If VendorRet.SelectSingleNode("./Mobile") IsNot Nothing Then .Mobile = VendorRet.SelectSingleNode("./Mobile").InnerText
                If VendorRet.SelectSingleNode("./Pager") IsNot Nothing Then .Pager = VendorRet.SelectSingleNode("./Pager").InnerText
                If VendorRet.SelectSingleNode("./AltPhone") IsNot Nothing Then .AltPhone = VendorRet.SelectSingleNode("./AltPhone").InnerText
                If VendorRet.SelectSingleNode("./Fax") IsNot Nothing Then .Fax = VendorRet.SelectSingleNode("./Fax").InnerText
                If VendorRet.SelectSingleNode("./Email") IsNot Nothing Then .Email = VendorRet.SelectSingleNode("./Email").InnerText
                If VendorRet.SelectSingleNode("./Cc") IsNot Nothing Then .Cc = VendorRet.SelectSingleNode("./Cc").InnerText
                If VendorRet.SelectSingleNode("./Contact") IsNot Nothing Then .Contact = VendorRet.SelectSingleNode("./Contact").InnerText
                If VendorRet.SelectSingleNode("./AltContact") IsNot Nothing Then .AltContact = VendorRet.SelectSingleNode("./AltContact").InnerText
                If VendorRet.SelectSingleNode("./NameOnCheck") IsNot Nothing Then .NameOnCheck = VendorRet.SelectSingleNode("./NameOnCheck").InnerText
                If VendorRet.SelectSingleNode("./Notes") IsNot Nothing Then .Notes = VendorRet.SelectSingleNode("./Notes").InnerText
                If VendorRet.SelectSingleNode("./AccountNumber") IsNot Nothing Then .AccountNumber = VendorRet.SelectSingleNode("./AccountNumber").InnerText
                ' Reference blocks such as VendorTypeRef carry a ListID and a FullName pair. Each
                ' half is copied on its own, so a reference that has only a FullName still fills
                ' that property.
                If VendorRet.SelectSingleNode("./VendorTypeRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./VendorTypeRef/ListID") IsNot Nothing Then .VendorTypeRef_ListID = VendorRet.SelectSingleNode("./VendorTypeRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./VendorTypeRef/FullName") IsNot Nothing Then .VendorTypeRef_FullName = VendorRet.SelectSingleNode("./VendorTypeRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = VendorRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = VendorRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                ' CreditLimit and Balance, like the flags, are copied as element text with no
                ' parsing here.
                If VendorRet.SelectSingleNode("./CreditLimit") IsNot Nothing Then .CreditLimit = VendorRet.SelectSingleNode("./CreditLimit").InnerText
                If VendorRet.SelectSingleNode("./VendorTaxIdent") IsNot Nothing Then .VendorTaxIdent = VendorRet.SelectSingleNode("./VendorTaxIdent").InnerText
                If VendorRet.SelectSingleNode("./IsVendorEligibleFor1099") IsNot Nothing Then .IsVendorEligibleFor1099 = VendorRet.SelectSingleNode("./IsVendorEligibleFor1099").InnerText
                If VendorRet.SelectSingleNode("./Balance") IsNot Nothing Then .Balance = VendorRet.SelectSingleNode("./Balance").InnerText
                If VendorRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = VendorRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = VendorRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./BillingRateRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./BillingRateRef/ListID") IsNot Nothing Then .BillingRateRef_ListID = VendorRet.SelectSingleNode("./BillingRateRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./BillingRateRef/FullName") IsNot Nothing Then .BillingRateRef_FullName = VendorRet.SelectSingleNode("./BillingRateRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = VendorRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = VendorRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./SalesTaxCountry") IsNot Nothing Then .SalesTaxCountry = VendorRet.SelectSingleNode("./SalesTaxCountry").InnerText
                If VendorRet.SelectSingleNode("./IsSalesTaxAgency") IsNot Nothing Then .IsSalesTaxAgency = VendorRet.SelectSingleNode("./IsSalesTaxAgency").InnerText
                If VendorRet.SelectSingleNode("./SalesTaxReturnRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./SalesTaxReturnRef/ListID") IsNot Nothing Then .SalesTaxReturnRef_ListID = VendorRet.SelectSingleNode("./SalesTaxReturnRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./SalesTaxReturnRef/FullName") IsNot Nothing Then .SalesTaxReturnRef_FullName = VendorRet.SelectSingleNode("./SalesTaxReturnRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./TaxRegistrationNumber") IsNot Nothing Then .TaxRegistrationNumber = VendorRet.SelectSingleNode("./TaxRegistrationNumber").InnerText
                If VendorRet.SelectSingleNode("./ReportingPeriod") IsNot Nothing Then .ReportingPeriod = VendorRet.SelectSingleNode("./ReportingPeriod").InnerText
                If VendorRet.SelectSingleNode("./IsTaxTrackedOnPurchases") IsNot Nothing Then .IsTaxTrackedOnPurchases = VendorRet.SelectSingleNode("./IsTaxTrackedOnPurchases").InnerText
                If VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/ListID") IsNot Nothing Then .TaxOnPurchasesAccountRef_ListID = VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/FullName") IsNot Nothing Then .TaxOnPurchasesAccountRef_FullName = VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./IsTaxTrackedOnSales") IsNot Nothing Then .IsTaxTrackedOnSales = VendorRet.SelectSingleNode("./IsTaxTrackedOnSales").InnerText
                If VendorRet.SelectSingleNode("./IsTaxAgency") IsNot Nothing Then .IsTaxAgency = VendorRet.SelectSingleNode("./IsTaxAgency").InnerText
                If VendorRet.SelectSingleNode("./TaxOnSalesAccountRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/ListID") IsNot Nothing Then .TaxOnSalesAccountRef_ListID = VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/FullName") IsNot Nothing Then .TaxOnSalesAccountRef_FullName = VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./IsTaxOnTax") IsNot Nothing Then .IsTaxOnTax = VendorRet.SelectSingleNode("./IsTaxOnTax").InnerText
                If VendorRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = VendorRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If VendorRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = VendorRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If VendorRet.SelectSingleNode("./JobTitle") IsNot Nothing Then .JobTitle = VendorRet.SelectSingleNode("./JobTitle").InnerText
                ' ShipAddress is handled like VendorAddress above, with the same ten subfields.
                If VendorRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    If VendorRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = VendorRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = VendorRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = VendorRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = VendorRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = VendorRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = VendorRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = VendorRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = VendorRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = VendorRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If VendorRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = VendorRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If

                If VendorRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = VendorRet.SelectSingleNode("./ExternalGUID").InnerText
                ' DataExtRet 
                Dim nodeListDataExtRet As XmlNodeList = VendorRet.SelectNodes("./DataExtRet")
                If nodeListDataExtRet IsNot Nothing Then
                    ' The table name, the DataExtRet nodes and the fifteen CustomField properties
                    ' are passed together. How the extension values are matched to those fields is
                    ' decided by SetCustomFieldByTableNameQB.
                    SetCustomFieldByTableNameQB(TableNameQB, nodeListDataExtRet, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                ' Save additionalContact
                Dim nodeListAdditionalContactRef As XmlNodeList = VendorRet.SelectNodes("./AdditionalContactRef")
                If nodeListAdditionalContactRef IsNot Nothing Then
                    ' SeqNum records the 1-based position of each AdditionalContactRef in document
                    ' order. For example, three such elements get 1, 2 and 3.
                    Dim myCounter As Integer = 0
                    Dim _AddNoInd As AdditionalContact
                    For myCounter = 0 To nodeListAdditionalContactRef.Count - 1
                        _AddNoInd = New AdditionalContact
                        Dim invLineNode As XmlNode = nodeListAdditionalContactRef.Item(myCounter)

                        With _AddNoInd
                            If invLineNode.SelectSingleNode("./ContactName") IsNot Nothing Then .ContactName = invLineNode.SelectSingleNode("./ContactName").InnerText
                            If invLineNode.SelectSingleNode("./ContactValue") IsNot Nothing Then .ContactValue = invLineNode.SelectSingleNode("./ContactValue").InnerText
                            .SeqNum = myCounter + 1
                        End With
                        ' The inner With has ended, so .ListID here refers to the vendor's ListID,
                        ' which ties each additional contact to its vendor.
                        _AddNoInd.PARENT_IDKEY = .ListID
                        .additionalContactList.Add(_AddNoInd)

                    Next myCounter
                End If

                ' ContactsRet 
                Dim nodeListContactsRet As XmlNodeList = VendorRet.SelectNodes("./ContactsRet")
                If nodeListContactsRet IsNot Nothing Then
                    Dim myCounter As Integer = 0
                    Dim _ContactsRetInd As ContactsRet
                    For myCounter = 0 To nodeListContactsRet.Count - 1
                        _ContactsRetInd = New ContactsRet
                        Dim invLineNode As XmlNode = nodeListContactsRet.Item(myCounter)

                        With _ContactsRetInd
                            ' The contact's ListID is read before its nested AdditionalContactRef
                            ' elements are processed, because those children use it as their
                            ' PARENT_IDKEY.
                            If invLineNode.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = invLineNode.SelectSingleNode("./ListID").InnerText
                            If invLineNode.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = invLineNode.SelectSingleNode("./TimeCreated").InnerText
                            If invLineNode.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = invLineNode.SelectSingleNode("./TimeModified").InnerText
                            If invLineNode.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = invLineNode.SelectSingleNode("./EditSequence").InnerText
                            If invLineNode.SelectSingleNode("./Contact") IsNot Nothing Then .Contact = invLineNode.SelectSingleNode("./Contact").InnerText
                            If invLineNode.SelectSingleNode("./Salutation") IsNot Nothing Then .Salutation = invLineNode.SelectSingleNode("./Salutation").InnerText
                            If invLineNode.SelectSingleNode("./FirstName") IsNot Nothing Then .FirstName = invLineNode.SelectSingleNode("./FirstName").InnerText
                            If invLineNode.SelectSingleNode("./MiddleName") IsNot Nothing Then .MiddleName = invLineNode.SelectSingleNode("./MiddleName").InnerText
                            If invLineNode.SelectSingleNode("./LastName") IsNot Nothing Then .LastName = invLineNode.SelectSingleNode("./LastName").InnerText
                            If invLineNode.SelectSingleNode("./JobTitle") IsNot Nothing Then .JobTitle = invLineNode.SelectSingleNode("./JobTitle").InnerText
                            ' Contacts are numbered 1, 2, 3 in document order, the same way as the
                            ' vendor-level additional contacts.
                            .SeqNum = myCounter + 1
                        End With


                        ' The XPath is relative to the contact node, so only AdditionalContactRef
                        ' elements under this contact are gathered, not the vendor-level ones.
                        ' This loop sets no SeqNum, so these entries keep their initial SeqNum
                        ' value.
                        Dim nodeListAdditionalContactRef2 As XmlNodeList = invLineNode.SelectNodes("./AdditionalContactRef")
                        If nodeListAdditionalContactRef2 IsNot Nothing Then
                            Dim myCounter2 As Integer = 0
                            Dim _AddNoInd As AdditionalContact
                            For myCounter2 = 0 To nodeListAdditionalContactRef2.Count - 1
                                _AddNoInd = New AdditionalContact
                                Dim invLineNode2 As XmlNode = nodeListAdditionalContactRef2.Item(myCounter2)

                                With _AddNoInd
                                    If invLineNode2.SelectSingleNode("./ContactName") IsNot Nothing Then .ContactName = invLineNode2.SelectSingleNode("./ContactName").InnerText
                                    If invLineNode2.SelectSingleNode("./ContactValue") IsNot Nothing Then .ContactValue = invLineNode2.SelectSingleNode("./ContactValue").InnerText
                                End With
                                ' The parent key here is the contact's ListID, not the vendor's,
                                ' so nested additional contacts hang off their contact.
                                _AddNoInd.PARENT_IDKEY = _ContactsRetInd.ListID
                                _ContactsRetInd.additionalContactList.Add(_AddNoInd)

                            Next myCounter2
                        End If


                        ' Back in the outer With, .ListID is the vendor's ListID, so each contact
                        ' is keyed to its vendor.
                        _ContactsRetInd.PARENT_IDKEY = .ListID

                        .contactsRetList.Add(_ContactsRetInd)

                    Next myCounter
                End If

                ' Save additionalNotesRet
                Dim nodeListAdditionalNotesRet As XmlNodeList = VendorRet.SelectNodes("./AdditionalNotesRet")
                If nodeListAdditionalNotesRet IsNot Nothing Then
                    Dim myCounter As Integer = 0
                    Dim _AddNoInd As AdditionalNotesRet
                    For myCounter = 0 To nodeListAdditionalNotesRet.Count - 1
                        _AddNoInd = New AdditionalNotesRet
                        Dim addNoteNode As XmlNode = nodeListAdditionalNotesRet.Item(myCounter)

                        With _AddNoInd
                            If addNoteNode.SelectSingleNode("./NoteID") IsNot Nothing Then .NoteID = addNoteNode.SelectSingleNode("./NoteID").InnerText
                            ' DateNote is stored as the raw element text and is not passed through
                            ' DateTimeFromQBToDB.
                            If addNoteNode.SelectSingleNode("./DateNote") IsNot Nothing Then .DateNote = addNoteNode.SelectSingleNode("./DateNote").InnerText
                            ' The XML element is named Note, but its text goes into the Notes
                            ' property.
                            If addNoteNode.SelectSingleNode("./Note") IsNot Nothing Then .Notes = addNoteNode.SelectSingleNode("./Note").InnerText
                            .SeqNum = myCounter + 1
                        End With
                        _AddNoInd.PARENT_IDKEY = .ListID
                        .AdditionalNotesRetList.Add(_AddNoInd)

                    Next myCounter
                End If

                ' Save PrefillAccountRef
                Dim nodeListPrefillAccountRef As XmlNodeList = VendorRet.SelectNodes("./PrefillAccountRef")
                If nodeListPrefillAccountRef IsNot Nothing Then
                    Dim myCounter As Integer = 0
                    Dim _AddNoInd As PrefillAccountRet
                    For myCounter = 0 To nodeListPrefillAccountRef.Count - 1
                        _AddNoInd = New PrefillAccountRet
                        Dim invLineNode As XmlNode = nodeListPrefillAccountRef.Item(myCounter)

                        With _AddNoInd
                            If invLineNode.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = invLineNode.SelectSingleNode("./ListID").InnerText
                            If invLineNode.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = invLineNode.SelectSingleNode("./FullName").InnerText
                        End With
                        _AddNoInd.PARENT_IDKEY = .ListID
                        ' SeqNum is set outside the inner With, but the numbering is the same: the
                        ' first PrefillAccountRef gets 1.
                        _AddNoInd.SeqNum = myCounter + 1
                        .prefillAccountRetList.Add(_AddNoInd)

                    Next myCounter
                End If

            End With

            ' Reaching this line means no exception was thrown above, so only fully parsed vendors
            ' enter the caller's list.
            _vendorList.Add(_Vendor)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' As in WalkVendorQueryRs, the failure is both logged and recorded through NewError,
            ' naming this method, and the caller's loop then carries on with the next record.
            NewError(TableNameQB, "WalkVendorRet", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' These delegate types are nested in Vendors and define signatures for callbacks. Cancel takes
    ''' no arguments, the record and child-record handlers take a sent count and a total count, the
    ''' child-table handler takes a table name, and the status handler takes a status string.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)
End Class
