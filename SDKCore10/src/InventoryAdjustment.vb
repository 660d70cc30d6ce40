''' <summary>
''' Represents one inventory adjustment transaction as flat string fields, plus a list of line
''' items. SetDataFromDB loads the fields from a row and records TxnID in the shared gIDKEYUpdating,
''' which every later error log for this record names. The CheckBeforeSend functions return
''' accumulated error text, where empty means the check passed. The BuildXml functions append
''' elements to the shared gXmlBuilder and then hand each line item to its own matching method.
''' Every method catches its exceptions, logs them and registers them through NewError, and the
''' functions return the exception message instead of throwing.
''' </summary>
Public Class InventoryAdjustment
    ''' <summary>
    ''' Line items are validated and serialized after the header fields, in list order; an empty
    ''' list simply emits no lines.
    ''' </summary>
    Public inventoryAdjustmentLineRetList As New List(Of InventoryAdjustmentLineRet)
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Memo As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Holds the row's Operation value lower-cased on load, e.g. "MOD" becomes "mod"; the methods
    ''' here never read it.
    ''' </summary>
    Public Operation As String = ""
    ''' <summary>
    ''' Reads columns by name from a late-bound row object; each DBNull becomes an empty string and
    ''' any other value is assigned as it stands. A missing column or an unconvertible value throws
    ''' and jumps to the catch, so fields after the failing column keep whatever values they had
    ''' before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' Set right after TxnID so that a failure on any later column is logged against this
            ' transaction; if reading TxnID itself fails, the log still carries the previous
            ' record's key.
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

            If IsDBNull(dr("AccountRef_ListID")) Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = dr("AccountRef_ListID")
            End If

            If IsDBNull(dr("AccountRef_FullName")) Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = dr("AccountRef_FullName")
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

            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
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
                ' Lower-casing lets later comparisons of Operation ignore the case stored in the
                ' database.
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is logged and registered but not rethrown, so the caller gets no signal
            ' from this Sub that loading stopped partway.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. InventoryAdjustment: " + gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustment", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' An add needs an account reference, given either by ListID or by FullName; the running error
    ''' text is then passed to each line item's own add check.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim txterror As String = ""
            ' Messages are joined with no separator, so several failures read as one run-on
            ' string; callers should only test whether the result is empty.
            If AccountRef_ListID = "" And AccountRef_FullName = "" Then txterror = txterror + "To add an InventoryAdjustment, you need to enter a AccountRef ListID or FullName."
            For Each lineRet In inventoryAdjustmentLineRetList
                lineRet.CheckBeforeSend_AddRq(txterror)
            Next
            Return txterror
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. InventoryAdjustment: " + gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustment", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' An update needs TxnID and EditSequence; with both empty the result holds both sentences back
    ''' to back. Unlike the add check, this one neither requires an account nor checks line items.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim txterror As String = ""
            If TxnID = "" Then
                txterror += "To update an InventoryAdjustment record, you have to provide a valid TxnID."
            End If
            If EditSequence = "" Then
                txterror += "To update an InventoryAdjustment record, you have to provide a valid EditSequence."
            End If
            Return txterror
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. InventoryAdjustment: " + gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustment", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Appends the add-request body to the shared builder in this order: AccountRef, TxnDate,
    ''' RefNumber, InventorySiteRef, CustomerRef, ClassRef, Memo, ExternalGUID, then the lines. It
    ''' returns an empty string on success or the exception message on failure; anything written
    ''' before a failure stays in the builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim MyXmlBuilder As XMLBLDR = gXmlBuilder

            ' ListID takes precedence over FullName: with ListID "80000001" and FullName
            ' "Inventory" both set, only ListID is written. A FullName goes out only when ListID
            ' is empty. The same rule applies to every reference below.
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                MyXmlBuilder.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then
                    MyXmlBuilder.CreateElement("ListID", AccountRef_ListID)
                End If
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then
                    MyXmlBuilder.CreateElement("FullName", AccountRef_FullName)
                End If
                MyXmlBuilder.EndAggregate("AccountRef")
            End If

            If TxnDate <> "" Then
                ' QBFormatDate is called twice, once to test and once to write; if it yields an
                ' empty string for an unparseable date, TxnDate is silently omitted rather than
                ' reported.
                If MyXmlBuilder.QBFormatDate(TxnDate) <> "" Then
                    MyXmlBuilder.CreateElement("TxnDate", MyXmlBuilder.QBFormatDate(TxnDate))
                End If
            End If
            If RefNumber <> "" Then MyXmlBuilder.CreateElement("RefNumber", RefNumber)

            ' The site reference is written only when gQBVersion is above 9 and multi-location
            ' inventory is enabled. With gQBVersion equal to 9, a filled InvSiteRef is dropped
            ' without any error.
            If gQBVersion > 9 Then
                If Preferences.IsMultiLocationInventoryEnabled Then
                    If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                        MyXmlBuilder.OpenAggregateOnly("InventorySiteRef", "", "", "")
                        If InvSiteRef_ListID <> "" Then
                            MyXmlBuilder.CreateElement("ListID", InvSiteRef_ListID)
                        End If
                        If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then
                            MyXmlBuilder.CreateElement("FullName", InvSiteRef_FullName)
                        End If
                        MyXmlBuilder.EndAggregate("InventorySiteRef")
                    End If
                End If
            End If

            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                MyXmlBuilder.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then
                    MyXmlBuilder.CreateElement("ListID", CustomerRef_ListID)
                End If
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then
                    MyXmlBuilder.CreateElement("FullName", CustomerRef_FullName)
                End If
                MyXmlBuilder.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                MyXmlBuilder.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then
                    MyXmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                    MyXmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If
                MyXmlBuilder.EndAggregate("ClassRef")
            End If

            If Memo <> "" Then MyXmlBuilder.CreateElement("Memo", Memo)
            ' ExternalGUID is sent only on add; the update builder never writes it.
            If ExternalGUID <> "" Then MyXmlBuilder.CreateElement("ExternalGUID", ExternalGUID)

            ' Line items follow every header element, so each line's output lands after
            ' ExternalGUID in the same builder.
            For Each lineRet In inventoryAdjustmentLineRetList
                lineRet.BuildXml_AddRq()
            Next

            ' This clears only the local reference; gXmlBuilder keeps the appended content for the
            ' caller.
            MyXmlBuilder = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. InventoryAdjustment: " + gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustment", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Appends the update-request body. It writes TxnID and EditSequence first, and it places
    ''' InventorySiteRef before TxnDate and RefNumber, which differs from the add order. Empty
    ''' fields are skipped rather than cleared, so an empty Memo leaves the stored memo untouched.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim MyXmlBuilder As XMLBLDR = gXmlBuilder

            ' TxnID and EditSequence are only written when present; CheckBeforeSend_ModRq is what
            ' makes them required, so calling this without that check can emit an update missing
            ' both.
            If TxnID <> "" Then MyXmlBuilder.CreateElement("TxnID", TxnID)
            If EditSequence <> "" Then MyXmlBuilder.CreateElement("EditSequence", EditSequence)
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                MyXmlBuilder.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then
                    MyXmlBuilder.CreateElement("ListID", AccountRef_ListID)
                End If
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then
                    MyXmlBuilder.CreateElement("FullName", AccountRef_FullName)
                End If
                MyXmlBuilder.EndAggregate("AccountRef")
            End If
            ' Uses the same version and preference gate as the add request, so site changes are
            ' ignored below version 10 or with multi-location inventory turned off.
            If gQBVersion > 9 Then
                If Preferences.IsMultiLocationInventoryEnabled Then
                    If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                        MyXmlBuilder.OpenAggregateOnly("InventorySiteRef", "", "", "")
                        If InvSiteRef_ListID <> "" Then
                            MyXmlBuilder.CreateElement("ListID", InvSiteRef_ListID)
                        End If
                        If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then
                            MyXmlBuilder.CreateElement("FullName", InvSiteRef_FullName)
                        End If
                        MyXmlBuilder.EndAggregate("InventorySiteRef")
                    End If
                End If
            End If
            If TxnDate <> "" Then
                If MyXmlBuilder.QBFormatDate(TxnDate) <> "" Then
                    MyXmlBuilder.CreateElement("TxnDate", MyXmlBuilder.QBFormatDate(TxnDate))
                End If
            End If
            If RefNumber <> "" Then MyXmlBuilder.CreateElement("RefNumber", RefNumber)
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                MyXmlBuilder.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then
                    MyXmlBuilder.CreateElement("ListID", CustomerRef_ListID)
                End If
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then
                    MyXmlBuilder.CreateElement("FullName", CustomerRef_FullName)
                End If
                MyXmlBuilder.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                MyXmlBuilder.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then
                    MyXmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                    MyXmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If
                MyXmlBuilder.EndAggregate("ClassRef")
            End If

            If Memo <> "" Then MyXmlBuilder.CreateElement("Memo", Memo)

            ' Each line item writes its own update elements after Memo, in list order.
            For Each lineRet In inventoryAdjustmentLineRetList
                lineRet.BuildXml_ModRq()
            Next

            MyXmlBuilder = Nothing
            ' An empty return means success; a non-empty return is the exception message, matching
            ' the convention of the check functions.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. InventoryAdjustment: " + gIDKEYUpdating, gMyName, False)
            NewError("InventoryAdjustment", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
