' Fetches the company preferences from QuickBooks in one query, parses the XML reply and stores
' each setting in module-level public fields for the rest of the program to read. Populate drives
' the round trip: it sends the request through SendRequestToQB, then checks the shared globals
' gResponseQBError, gResponse and gStatusCode, and calls WalkPreferencesQueryRs only when the
' status is "0". That method loads gResponse into an XmlDocument, sets the shared gResponseNode
' and passes each PreferencesRet node to WalkPreferencesRet, which copies the child values into
' the fields section by section. Progress and cancellation reach the caller through the module's
' events, and errors go to glog and NewError instead of being thrown.
Imports System.Xml
Imports System.Globalization
Imports Enumerations

''' <summary>
''' As a Module, every field is shared across the whole process, so there is one copy of the
''' preferences and each Populate call updates the same values; nothing here clears them between
''' calls.
''' </summary>
Module Preferences

    #Region "Code Header"

    'Notes: Preferences is a unique table. Only one exist. 

    #End Region

    ''' <summary>
    ''' Passed as the table key to SendRequestToQB, GetAttributes, TracePopulateSave and NewError,
    ''' so the request, the status lookup and the error records all use the same name.
    ''' </summary>
    Public Const TableNameQB As String = "Preferences"
    ''' <summary>
    ''' Paired with TableNameQB in the SendRequestToQB call to pick the qbTableName member for this
    ''' table.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Preferences

    #Region "Table Variables"

        #Region "AccountingPreferences"
        ''' <summary>
        ''' Each field keeps its declared default (False, 0, Nothing or the Nothing date) until
        ''' WalkPreferencesRet finds the matching element, and it keeps its last value when a later
        ''' reply omits that element.
        ''' </summary>
        Public IsUsingAccountNumbers As Boolean
        Public IsRequiringAccounts As Boolean
        Public IsUsingClassTracking As Boolean
        Public AssignClassesTo As String 'ClassPerLineItemType
        Public IsUsingAuditTrail As Boolean
        Public IsAssigningJournalNumbers As Boolean
        Public IsAssigningJournalEntryNumbers As Boolean
        ''' <summary>
        ''' Assigning Nothing to a Date yields Date.MinValue rather than a null, so that value means
        ''' no closing date has been read yet.
        ''' </summary>
        Public ClosingDate As Date = Nothing
        #End Region

        #Region "MultiCurrencyPreferences"
        'all or nothing
        Public HomeCurrency As String
        Public IsMultiCurrencyOn As Boolean 'must be true to get Home Currency back
        ''' <summary>
        ''' The ListID and FullName parts are filled from HomeCurrencyRef only when each child
        ''' element is present, so one can be set while the other stays Nothing.
        ''' </summary>
        Public HomeCurrencyRef_ListID As String
        Public HomeCurrencyRef_FullName As String
        #End Region

        #Region "MultiLocationInventoryPreferences"
        Public IsMultiLocationInventoryAvailable As Boolean
        Public IsMultiLocationInventoryEnabled As Boolean
        #End Region

        #Region "FinanceChargePreferences"
        ''' <summary>
        ''' Stored exactly as the reply gives it, with no scaling to a fraction, so "18.00" stays
        ''' 18.00.
        ''' </summary>
        Public AnnualInterestRate As Decimal
        Public MinFinanceCharge As Decimal
        ''' <summary>
        ''' Read with CInt, which throws on non-numeric text and rounds fractional text to the
        ''' nearest even integer: "10.5" gives 10 and "11.5" gives 12.
        ''' </summary>
        Public GracePeriod As Integer
        Public FinanceChargeAccountRef_ListID As String
        Public FinanceChargeAccountRef_FullName As String
        Public IsAssessingForOverdueCharges As Boolean
        Public CalculateChargesFrom As String  '	InvoiceDueDate | InvoiceOrCreditMemoDate
        Public IsMarkedToBePrinted As Boolean
        #End Region

        #Region "JobsAndEstimatesPreferences"
        Public IsUsingEstimates As Boolean
        Public IsUsingProgressInvoicing As Boolean
        Public IsPrintingItemsWithZeroAmounts As Boolean
        #End Region

        #Region "PurchasesAndVendorsPreferences"
        Public IsUsingInventory As Boolean
        ''' <summary>
        ''' Converted with CInt in the same way as GracePeriod, so fractional text is rounded and
        ''' non-numeric text stops the walk.
        ''' </summary>
        Public DaysBillsAreDue As Integer
        Public IsAutomaticallyUsingDiscounts As Boolean
        Public DefaultDiscountAccountRef_ListID As String
        Public DefaultDiscountAccountRef_FullName As String
        #End Region

        #Region "ReportsPreferences"
        Public AgingReportBasis As String 'AgingReportBasisType: Can be Age (of report), Due (if negative: in X days,
        'if positive: X days) or Current.
        Public SummaryReportBasis As String 'SummaryReportBasisType: Can be either Accrual or Cash.
        #End Region

        #Region "SalesAndCustomersPreferences"
        Public DefaultFOB As String
        Public DefaultShipMethodRef_ListID As String
        Public DefaultShipMethodRef_FullName As String
        Public DefaultMarkup As Decimal
        Public IsTrackingReimbursedExpensesAsIncome As Boolean
        Public IsAutoApplyingPayments As Boolean
			#Region "PriceLevels"
            Public IsUsingPriceLevels As Boolean
            Public IsRoundingSalesPriceUp As Boolean
            #End Region
        #End Region

        #Region "SalesTaxPreferences"
        Public DefaultItemSalesTaxRef_ListID As String
        Public DefaultItemSalesTaxRef_FullName As String
        Public PaySalesTax As String 'PaySalesTaxType: Can be one of the following values: Monthly, Quarterly, Yearly.
        Public DefaultTaxableSalesTaxCodeRef_ListID As String
        Public DefaultTaxableSalesTaxCodeRef_FullName As String
        Public DefaultNonTaxableSalesTaxCodeRef_ListID As String
        Public DefaultNonTaxableSalesTaxCodeRef_FullName As String
        Public IsUsingVendorTaxCode As Boolean
        Public IsUsingCustomerTaxCode As Boolean
        Public IsUsingAmountsIncludeTax As Boolean
        #End Region

        #Region "TimeTrackingPreferences"
        ''' <summary>
        ''' Kept as the raw element text and not converted to a DayOfWeek value, so callers compare
        ''' strings.
        ''' </summary>
        Public FirstDayOfWeek As String 'DayOfWeekType: Can be Sunday, Monday etc.
        #End Region

        #Region "CurrentAppAccessRights"
        ''' <summary>
        ''' The four access-rights fields come from the CurrentAppAccessRights section. The three
        ''' flags go through CBool, and the user name is stored as text.
        ''' </summary>
        Public IsAutomaticLoginAllowed As Boolean
        Public AutomaticLoginUserName As String
        Public IsPersonalDataAccessAllowed As Boolean
        Public IsSensitiveDataAccessAllowed As Boolean
        #End Region

        #Region "ItemsAndInventoryPreferences"
        Public EnhancedInventoryReceivingEnabled As Boolean
        ''' <summary>
        ''' Despite the Is prefix, this field holds the element's text and not a Boolean, so callers
        ''' must compare it against the listed strings.
        ''' </summary>
        Public IsTrackingSerialOrLotNumber As String  '"SerialNumber" | "LotNumber | "None" (added in 12.0)
        Public IsTrackingOnSalesTransactionsEnabled As Boolean
        Public IsTrackingOnPurchaseTransactionsEnabled As Boolean
        Public IsTrackingOnInventoryAdjustmentEnabled As Boolean
        Public IsTrackingOnBuildAssemblyEnabled As Boolean
        'ReSharper disable once InconsistentNaming
        Public FIFOEnabled As Boolean
        ''' <summary>
        ''' Uses the same Nothing-date default as ClosingDate and is parsed with Date.Parse when its
        ''' element is present.
        ''' </summary>
        Public FIFOEffectiveDate As Date = Nothing
        Public IsRSBEnabled As Boolean
        Public IsBarcodeEnabled As Boolean
        #End Region

    #End Region

    #Region "Controls event declarations"

    'Update counts or status
    Public Event StatusEvent(ByVal _Status As String)
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised by Populate just before it returns False because gCancel is set.
    ''' </summary>
    Public Event CancelEvent()

    #End Region

    ''' <summary>
    ''' Returns True only when the status code is "0" and the reply has been walked. Cancel, a
    ''' QuickBooks error, an empty reply, a non-zero status and an exception all return False. Parse
    ''' errors inside the walk are caught there, so True does not mean every field was read.
    ''' </summary>
    Function Populate() As Boolean

        ' The early Return statements bypass this variable, so it is set to True only in the
        ' status "0" branch.
        Dim populated As Boolean = False

        Try

            glog.LogEntry(gInfo, "Populating Preferences Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Preferences Table.")
            ' Resets the shared sent-record counter at the start of each run. Nothing in this
            ' module increments it afterwards.
            gRecordSent = 0

            'Send the request
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' This first cancel check runs before any request goes out, so a cancel that is
            ' already pending costs no QuickBooks round trip.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' SendRequestToQB reports through shared globals instead of a return value, so the
            ' checks below read gResponseQBError, gResponse and gStatusMessage after it returns.
            SendRequestToQB(TableNameQB, EnumTableName)

            ' A non-empty error text ends the run with False. No log entry is written here and no
            ' CancelEvent is raised, even when a cancel is also pending.
            If gResponseQBError <> "" Then Return False

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' This second cancel check catches a cancel set while the query ran, so parsing never
            ' starts and the fields keep their previous values.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A reply that is empty but has no error text is logged with gStatusMessage and
            ' treated as a failure.
            If gResponse = "" Then
                glog.LogEntry(gError, "Preferences: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' The branch below tests gStatusCode and gStatusMessage as they stand after this call
            ' for the Preferences table.
            GetAttributes(TableNameQB)
            ' Only the exact text "0" counts as success. Any other code, including a non-zero
            ' warning code, goes to the Else branch.
            If gStatusCode = "0" Then
                ' Runs before the walk, so it still runs when parsing later fails.
                TracePopulateSave(TableNameQB, "")
                WalkPreferencesQueryRs()
                ' Set after the walk returns. Because the walk catches its own exceptions, a parse
                ' failure still leaves this True.
                populated = True
            Else
                ' This is an exact, case-sensitive match against one message. Any other wording
                ' for a missing match is logged as an error instead of a warning, and both
                ' branches return False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Preferences is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Populating Preferences  Table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
            Return populated
        Catch ex As Exception
            ' Exceptions from the request, the status checks or event handlers end up here. They
            ' are logged, recorded through NewError, and turned into a False result instead of
            ' being rethrown.
            glog.LogEntry(gError, "Error Populating Preferences  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Parses the shared gResponse string and sends each PreferencesRet node to WalkPreferencesRet.
    ''' Malformed XML makes LoadXml throw; that exception is caught and recorded below and does not
    ''' reach Populate.
    ''' </summary>
    Private Sub WalkPreferencesQueryRs()

        Try

            Dim mXmlDoc As New XmlDocument
            mXmlDoc.LoadXml(gResponse)
            ' GetElementsByTagName searches the whole document, so a PreferencesQueryRs element is
            ' found at any depth.
            Dim mXmlList As XmlNodeList = mXmlDoc.GetElementsByTagName("PreferencesQueryRs")
            'Get the first node after the response node
            If mXmlList.Count > 0 Then
                ' Only the first PreferencesQueryRs is used, and it is stored in the shared
                ' gResponseNode where other code can read it.
                gResponseNode = mXmlList.Item(0)
                ' Convert.ToInt32 throws on non-numeric text, which lands in the Catch. When
                ' Populate is the caller the code is "0", so this test passes.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' An XPath that starts with // searches from the document root and not from
                    ' gResponseNode, so it returns every PreferencesRet anywhere in the reply.
                    Dim mXmlNodeList As XmlNodeList = gResponseNode.SelectNodes("//PreferencesRet")
                    ' With zero matches no field changes. With several matches each walk
                    ' overwrites the fields it finds, so the last node wins for every element it
                    ' contains.
                    For Index As Integer = 0 To mXmlNodeList.Count - 1
                        Dim mXmlNode As XmlNode = mXmlNodeList.Item(Index)
                        WalkPreferencesRet(mXmlNode) 'call it 1 time for every node found
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Preferences Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPreferencesQueryRs", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Copies each present element of one PreferencesRet node into its field, and an absent section
    ''' or element leaves its field unchanged. One Try covers the whole method, so the first
    ''' conversion that throws stops the walk. Fields assigned before it keep their new values,
    ''' later ones keep their old values, and the error is logged instead of passed up.
    ''' </summary>
    Private Sub WalkPreferencesRet(ByVal PreferencesRet As XmlNode)
        Try

            ' A Nothing node returns at once with no fields changed.
            If PreferencesRet Is Nothing Then Exit Sub

            ' Each section is tested before its children. The child paths repeat the full section
            ' path, so the section test only skips work and the child tests alone decide what is
            ' assigned.
            If Not PreferencesRet.SelectSingleNode("./AccountingPreferences") Is Nothing Then
                ' CBool accepts "true" or "false" in any letter case, and numeric text where zero
                ' is False: "true" gives True and "0" gives False. Any other text throws and ends
                ' the walk.
                If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/IsUsingAccountNumbers") Is Nothing Then IsUsingAccountNumbers = CBool(PreferencesRet.SelectSingleNode("./AccountingPreferences/IsUsingAccountNumbers").InnerText)
                If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/IsRequiringAccounts") Is Nothing Then IsRequiringAccounts = CBool(PreferencesRet.SelectSingleNode("./AccountingPreferences/IsRequiringAccounts").InnerText)
                If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/IsUsingClassTracking") Is Nothing Then IsUsingClassTracking = CBool(PreferencesRet.SelectSingleNode("./AccountingPreferences/IsUsingClassTracking").InnerText)
                ' String fields take InnerText unchanged, so an empty element sets the field to an
                ' empty string rather than leaving it Nothing.
                If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/AssignClassesTo") Is Nothing Then AssignClassesTo = PreferencesRet.SelectSingleNode("./AccountingPreferences/AssignClassesTo").InnerText
                If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/IsUsingAuditTrail") Is Nothing Then IsUsingAuditTrail = CBool(PreferencesRet.SelectSingleNode("./AccountingPreferences/IsUsingAuditTrail").InnerText)
                If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/IsAssigningJournalEntryNumbers") Is Nothing Then IsAssigningJournalEntryNumbers = CBool(PreferencesRet.SelectSingleNode("./AccountingPreferences/IsAssigningJournalEntryNumbers").InnerText)
            ' Unlike the invariant-culture Decimal.Parse calls below, Date.Parse here uses the
            ' current thread culture. Text it cannot parse throws before any finance charge
            ' setting is read.
            If Not PreferencesRet.SelectSingleNode("./AccountingPreferences/ClosingDate") Is Nothing Then ClosingDate = Date.Parse(PreferencesRet.SelectSingleNode("./AccountingPreferences/ClosingDate").InnerText)
            End If

            If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences") Is Nothing Then
                ' Decimal.Parse uses the invariant culture here, so the point in "18.00" is read as
                ' the decimal mark whatever the current culture.
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/AnnualInterestRate") Is Nothing Then AnnualInterestRate = Decimal.Parse(PreferencesRet.SelectSingleNode("./FinanceChargePreferences/AnnualInterestRate").InnerText, CultureInfo.InvariantCulture)
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/MinFinanceCharge") Is Nothing Then MinFinanceCharge = Decimal.Parse(PreferencesRet.SelectSingleNode("./FinanceChargePreferences/MinFinanceCharge").InnerText, CultureInfo.InvariantCulture)
                ' A GracePeriod that fails CInt stops the walk here, so the account reference and
                ' the later flags in this section are not read.
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/GracePeriod") Is Nothing Then GracePeriod = CInt(PreferencesRet.SelectSingleNode("./FinanceChargePreferences/GracePeriod").InnerText)
                ' Reference elements are read as a ListID and FullName pair, and this outer test
                ' skips both when the Ref element is missing.
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/FinanceChargeAccountRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/FinanceChargeAccountRef/ListID") Is Nothing Then FinanceChargeAccountRef_ListID = PreferencesRet.SelectSingleNode("./FinanceChargePreferences/FinanceChargeAccountRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/FinanceChargeAccountRef/FullName") Is Nothing Then FinanceChargeAccountRef_FullName = PreferencesRet.SelectSingleNode("./FinanceChargePreferences/FinanceChargeAccountRef/FullName").InnerText
                End If
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/IsAssessingForOverdueCharges") Is Nothing Then IsAssessingForOverdueCharges = CBool(PreferencesRet.SelectSingleNode("./FinanceChargePreferences/IsAssessingForOverdueCharges").InnerText)
                ' Stored as raw text. The field's comment lists the expected values, but nothing
                ' here checks them.
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/CalculateChargesFrom") Is Nothing Then CalculateChargesFrom = PreferencesRet.SelectSingleNode("./FinanceChargePreferences/CalculateChargesFrom").InnerText
                If Not PreferencesRet.SelectSingleNode("./FinanceChargePreferences/IsMarkedToBePrinted") Is Nothing Then IsMarkedToBePrinted = CBool(PreferencesRet.SelectSingleNode("./FinanceChargePreferences/IsMarkedToBePrinted").InnerText)
            End If

            If Not PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences/IsUsingEstimates") Is Nothing Then IsUsingEstimates = CBool(PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences/IsUsingEstimates").InnerText)
                If Not PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences/IsUsingProgressInvoicing") Is Nothing Then IsUsingProgressInvoicing = CBool(PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences/IsUsingProgressInvoicing").InnerText)
                If Not PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences/IsPrintingItemsWithZeroAmounts") Is Nothing Then IsPrintingItemsWithZeroAmounts = CBool(PreferencesRet.SelectSingleNode("./JobsAndEstimatesPreferences/IsPrintingItemsWithZeroAmounts").InnerText)
            End If

            ' Only IsMultiCurrencyOn and the HomeCurrencyRef pair are read from this section.
            If Not PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/IsMultiCurrencyOn") Is Nothing Then IsMultiCurrencyOn = CBool(PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/IsMultiCurrencyOn").InnerText)
                If Not PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/HomeCurrencyRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/HomeCurrencyRef/ListID") Is Nothing Then HomeCurrencyRef_ListID = PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/HomeCurrencyRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/HomeCurrencyRef/FullName") Is Nothing Then HomeCurrencyRef_FullName = PreferencesRet.SelectSingleNode("./MultiCurrencyPreferences/HomeCurrencyRef/FullName").InnerText
                End If
            End If

            ' Both multi-location flags go through CBool and are only assigned when present.
            If Not PreferencesRet.SelectSingleNode("./MultiLocationInventoryPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./MultiLocationInventoryPreferences/IsMultiLocationInventoryAvailable") Is Nothing Then IsMultiLocationInventoryAvailable = CBool(PreferencesRet.SelectSingleNode("./MultiLocationInventoryPreferences/IsMultiLocationInventoryAvailable").InnerText)
                If Not PreferencesRet.SelectSingleNode("./MultiLocationInventoryPreferences/IsMultiLocationInventoryEnabled") Is Nothing Then IsMultiLocationInventoryEnabled = CBool(PreferencesRet.SelectSingleNode("./MultiLocationInventoryPreferences/IsMultiLocationInventoryEnabled").InnerText)
            End If

            ' Sections are read in this order, which differs from the field declarations. The
            ' order matters only when a conversion throws, because no section after the failing
            ' element is read.
            If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/IsUsingInventory") Is Nothing Then IsUsingInventory = CBool(PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/IsUsingInventory").InnerText)
                ' Converted with CInt like GracePeriod, so text such as "30" gives 30 and a
                ' non-numeric value stops the walk before the discount settings.
                If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DaysBillsAreDue") Is Nothing Then DaysBillsAreDue = CInt(PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DaysBillsAreDue").InnerText)
                If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/IsAutomaticallyUsingDiscounts") Is Nothing Then IsAutomaticallyUsingDiscounts = CBool(PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/IsAutomaticallyUsingDiscounts").InnerText)
                If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DefaultDiscountAccountRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DefaultDiscountAccountRef/ListID") Is Nothing Then DefaultDiscountAccountRef_ListID = PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DefaultDiscountAccountRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DefaultDiscountAccountRef/FullName") Is Nothing Then DefaultDiscountAccountRef_FullName = PreferencesRet.SelectSingleNode("./PurchasesAndVendorsPreferences/DefaultDiscountAccountRef/FullName").InnerText
                End If

            End If


            ' Both report settings are stored as raw text and are not checked against the values
            ' listed in the field comments.
            If Not PreferencesRet.SelectSingleNode("./ReportsPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./ReportsPreferences/AgingReportBasis") Is Nothing Then AgingReportBasis = PreferencesRet.SelectSingleNode("./ReportsPreferences/AgingReportBasis").InnerText
                If Not PreferencesRet.SelectSingleNode("./ReportsPreferences/SummaryReportBasis") Is Nothing Then SummaryReportBasis = PreferencesRet.SelectSingleNode("./ReportsPreferences/SummaryReportBasis").InnerText
            End If

            If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences") Is Nothing Then
                ' The ship-method reference follows the same ListID and FullName pattern as the
                ' other Ref elements.
                If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultShipMethodRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultShipMethodRef/ListID") Is Nothing Then DefaultShipMethodRef_ListID = PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultShipMethodRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultShipMethodRef/FullName") Is Nothing Then DefaultShipMethodRef_FullName = PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultShipMethodRef/FullName").InnerText
                End If
                If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultFOB") Is Nothing Then DefaultFOB = PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultFOB").InnerText
                ' DefaultMarkup uses the same invariant-culture Decimal.Parse as the finance
                ' charge values.
                If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultMarkup") Is Nothing Then DefaultMarkup = Decimal.Parse(PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/DefaultMarkup").InnerText, CultureInfo.InvariantCulture)
                If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/IsTrackingReimbursedExpensesAsIncome") Is Nothing Then IsTrackingReimbursedExpensesAsIncome = CBool(PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/IsTrackingReimbursedExpensesAsIncome").InnerText)
                If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/IsAutoApplyingPayments") Is Nothing Then IsAutoApplyingPayments = CBool(PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/IsAutoApplyingPayments").InnerText)
                ' PriceLevels is a nested section, tested before its two Boolean children are
                ' read.
                If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/PriceLevels") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/PriceLevels/IsUsingPriceLevels") Is Nothing Then IsUsingPriceLevels = CBool(PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/PriceLevels/IsUsingPriceLevels").InnerText)
                    If Not PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/PriceLevels/IsRoundingSalesPriceUp") Is Nothing Then IsRoundingSalesPriceUp = CBool(PreferencesRet.SelectSingleNode("./SalesAndCustomersPreferences/PriceLevels/IsRoundingSalesPriceUp").InnerText)
                End If
            End If

            ' The three references in this section use the ListID and FullName pattern. The
            ' remaining values are text or CBool flags.
            If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultItemSalesTaxRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultItemSalesTaxRef/ListID") Is Nothing Then DefaultItemSalesTaxRef_ListID = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultItemSalesTaxRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultItemSalesTaxRef/FullName") Is Nothing Then DefaultItemSalesTaxRef_FullName = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultItemSalesTaxRef/FullName").InnerText
                End If
                ' Stored as raw text, so a value outside Monthly, Quarterly or Yearly passes
                ' through unchanged.
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/PaySalesTax") Is Nothing Then PaySalesTax = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/PaySalesTax").InnerText
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultTaxableSalesTaxCodeRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultTaxableSalesTaxCodeRef/ListID") Is Nothing Then DefaultTaxableSalesTaxCodeRef_ListID = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultTaxableSalesTaxCodeRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultTaxableSalesTaxCodeRef/FullName") Is Nothing Then DefaultTaxableSalesTaxCodeRef_FullName = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultTaxableSalesTaxCodeRef/FullName").InnerText
                End If
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultNonTaxableSalesTaxCodeRef") Is Nothing Then
                    If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultNonTaxableSalesTaxCodeRef/ListID") Is Nothing Then DefaultNonTaxableSalesTaxCodeRef_ListID = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultNonTaxableSalesTaxCodeRef/ListID").InnerText
                    If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultNonTaxableSalesTaxCodeRef/FullName") Is Nothing Then DefaultNonTaxableSalesTaxCodeRef_FullName = PreferencesRet.SelectSingleNode("./SalesTaxPreferences/DefaultNonTaxableSalesTaxCodeRef/FullName").InnerText
                End If
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/IsUsingVendorTaxCode") Is Nothing Then IsUsingVendorTaxCode = CBool(PreferencesRet.SelectSingleNode("./SalesTaxPreferences/IsUsingVendorTaxCode").InnerText)
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/IsUsingCustomerTaxCode") Is Nothing Then IsUsingCustomerTaxCode = CBool(PreferencesRet.SelectSingleNode("./SalesTaxPreferences/IsUsingCustomerTaxCode").InnerText)
                If Not PreferencesRet.SelectSingleNode("./SalesTaxPreferences/IsUsingAmountsIncludeTax") Is Nothing Then IsUsingAmountsIncludeTax = CBool(PreferencesRet.SelectSingleNode("./SalesTaxPreferences/IsUsingAmountsIncludeTax").InnerText)
            End If

            ' This is the only value read from the time-tracking section.
            If Not PreferencesRet.SelectSingleNode("./TimeTrackingPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./TimeTrackingPreferences/FirstDayOfWeek") Is Nothing Then FirstDayOfWeek = PreferencesRet.SelectSingleNode("./TimeTrackingPreferences/FirstDayOfWeek").InnerText
            End If

            If Not PreferencesRet.SelectSingleNode("./CurrentAppAccessRights") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/IsAutomaticLoginAllowed") Is Nothing Then IsAutomaticLoginAllowed = CBool(PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/IsAutomaticLoginAllowed").InnerText)
                ' The user name is stored as text; an empty element gives an empty string.
                If Not PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/AutomaticLoginUserName") Is Nothing Then AutomaticLoginUserName = PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/AutomaticLoginUserName").InnerText
                If Not PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/IsPersonalDataAccessAllowed") Is Nothing Then IsPersonalDataAccessAllowed = CBool(PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/IsPersonalDataAccessAllowed").InnerText)
                If Not PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/IsSensitiveDataAccessAllowed") Is Nothing Then IsSensitiveDataAccessAllowed = CBool(PreferencesRet.SelectSingleNode("./CurrentAppAccessRights/IsSensitiveDataAccessAllowed").InnerText)
            End If

            ' This is the last section read, so a failure anywhere earlier in the walk leaves all
            ' of these fields at their previous values.
            If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences") Is Nothing Then
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/EnhancedInventoryReceivingEnabled") Is Nothing Then EnhancedInventoryReceivingEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/EnhancedInventoryReceivingEnabled").InnerText)
                ' Assigned from the text without CBool, matching its String field.
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingSerialOrLotNumber") Is Nothing Then IsTrackingSerialOrLotNumber = PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingSerialOrLotNumber").InnerText
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnSalesTransactionsEnabled") Is Nothing Then IsTrackingOnSalesTransactionsEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnSalesTransactionsEnabled").InnerText)
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnPurchaseTransactionsEnabled") Is Nothing Then IsTrackingOnPurchaseTransactionsEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnPurchaseTransactionsEnabled").InnerText)
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnInventoryAdjustmentEnabled") Is Nothing Then IsTrackingOnInventoryAdjustmentEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnInventoryAdjustmentEnabled").InnerText)
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnBuildAssemblyEnabled") Is Nothing Then IsTrackingOnBuildAssemblyEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsTrackingOnBuildAssemblyEnabled").InnerText)
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/FIFOEnabled") Is Nothing Then FIFOEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/FIFOEnabled").InnerText)
                ' Parsed with the same current-culture Date.Parse as ClosingDate, and a failure
                ' here skips the last two flags.
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/FIFOEffectiveDate") Is Nothing Then FIFOEffectiveDate = Date.Parse(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/FIFOEffectiveDate").InnerText)
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsRSBEnabled") Is Nothing Then IsRSBEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsRSBEnabled").InnerText)
                If Not PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsBarcodeEnabled") Is Nothing Then IsBarcodeEnabled = CBool(PreferencesRet.SelectSingleNode("./ItemsAndInventoryPreferences/IsBarcodeEnabled").InnerText)
            End If

        Catch ex As Exception
            ' Logs only the exception message, without naming the element that failed, then
            ' records the error through NewError under this method's name.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPreferencesRet", ex.Message, "")
        End Try

    End Sub


End Module
