''' <summary>
''' Holds one vehicle mileage record as text fields, loads it from a database row and turns it into
''' the XML body of an add request. SetDataFromDB fills the fields and stores the TxnID in
''' gIDKEYUpdating. CheckBeforeSend_AddRq then checks that a vehicle reference is present, and
''' BuildXml_AddRq appends elements for the filled fields to the shared gXmlBuilder. Both functions
''' return an empty string on success and an error message otherwise. Every method logs failures
''' through glog and NewError, tagged with the current gIDKEYUpdating.
''' </summary>
Public Class VehicleMileage

#Region "Class Attributes"

    ''' <summary>
    ''' Every field is text and starts empty. An empty string stands for a missing value, both when
    ''' loading and when deciding which XML elements to write.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public VehicleRef_ListID As String = ""
    Public VehicleRef_FullName As String = "" 'Part of aggregate VehicleRef
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = "" 'Part of aggregate CustomerRef
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = "" 'Part of aggregate ItemRef
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = "" 'Part of aggregate ClassRef
    Public TripStartDate As String = "" 'DateTime
    Public TripEndDate As String = "" 'DateTime
    ''' <summary>
    ''' Kept as text but passed through Decimal.Parse in BuildXml_AddRq, so a non-numeric value
    ''' makes that method fail.
    ''' </summary>
    Public OdometerStart As String = "" 'Numeric(S)
    Public OdometerEnd As String = "" 'Numeric(S)
    Public TotalMiles As String = "" 'Numeric(S)
    Public Notes As String = ""
    Public BillableStatus As String = "" 'Enumeration
    ''' <summary>
    ''' Marked RO and filled by SetDataFromDB, but BuildXml_AddRq never writes this field or
    ''' StandardMileageTotalAmount.
    ''' </summary>
    Public StandardMileageRate As String = "" 'RO
    Public StandardMileageTotalAmount As String = "" 'RO
    Public BillableRate As String = "" 'Numeric(S)
    Public BillableAmount As String = "" 'Numeric(S)
    Public UserData As String = ""

    ''' <summary>
    ''' Stored in lower case by SetDataFromDB.
    ''' </summary>
    Public Operation As String = ""

#End Region

#Region "Public Methods (Get Set)"

    ''' <summary>
    ''' Reads each column by name from a late-bound row and maps DBNull to an empty string. A
    ''' missing column raises an error, which is handled by the Catch below.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set straight after TxnID so that any failure later in this method or in the other
            ' two methods logs this transaction's ID.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("VehicleRef_ListID")) Then VehicleRef_ListID = "" Else VehicleRef_ListID = dr("VehicleRef_ListID")
            If IsDBNull(dr("VehicleRef_FullName")) Then VehicleRef_FullName = "" Else VehicleRef_FullName = dr("VehicleRef_FullName")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("TripStartDate")) Then TripStartDate = "" Else TripStartDate = dr("TripStartDate")
            If IsDBNull(dr("TripEndDate")) Then TripEndDate = "" Else TripEndDate = dr("TripEndDate")
            If IsDBNull(dr("OdometerStart")) Then OdometerStart = "" Else OdometerStart = dr("OdometerStart")
            If IsDBNull(dr("OdometerEnd")) Then OdometerEnd = "" Else OdometerEnd = dr("OdometerEnd")
            If IsDBNull(dr("TotalMiles")) Then TotalMiles = "" Else TotalMiles = dr("TotalMiles")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("BillableStatus")) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
            If IsDBNull(dr("StandardMileageRate")) Then StandardMileageRate = "" Else StandardMileageRate = dr("StandardMileageRate")
            If IsDBNull(dr("StandardMileageTotalAmount")) Then StandardMileageTotalAmount = "" Else StandardMileageTotalAmount = dr("StandardMileageTotalAmount")
            If IsDBNull(dr("BillableRate")) Then BillableRate = "" Else BillableRate = dr("BillableRate")
            If IsDBNull(dr("BillableAmount")) Then BillableAmount = "" Else BillableAmount = dr("BillableAmount")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")

            ' Lowercased here, so a stored value of "Add" arrives as "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))


        Catch ex As Exception
            ' On failure, the fields read before the failing column keep their new values and the
            ' later ones keep whatever they held before.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. VehicleMileage: " & gIDKEYUpdating, gMyName, False)
            NewError("VehicleMileage", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errMsg As String = ""

            ' The vehicle reference is the only required data checked. Either its ListID or its
            ' FullName is enough.
            If VehicleRef_ListID = "" And VehicleRef_FullName = "" Then errMsg &= "To add a VehicleMileage, you need to enter a VehicleRef ListID or FullName."
            Return errMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. VehicleMileage: " & gIDKEYUpdating, gMyName, False)
            NewError("VehicleMileage", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text keeps the rule that any non-empty result means the
            ' record is not ready to send.
            Return ex.Message
        End Try
    End Function

    Public Function BuildXml_AddRq() As String
        Try
            ' Elements are appended to the shared builder in the order of the blocks below, so
            ' that order sets their order in the request.
            With gXmlBuilder
                'Aggregate VehicleRef
                If VehicleRef_ListID <> "" Or VehicleRef_FullName <> "" Then
                    .OpenAggregateOnly("VehicleRef")
                    If VehicleRef_ListID <> "" Then .CreateElement("ListID", VehicleRef_ListID)
                    ' ListID takes precedence: if both are set, only ListID is written. With
                    ' ListID "" and FullName "Truck", only FullName is written.
                    If VehicleRef_FullName <> "" And VehicleRef_ListID = "" Then .CreateElement("FullName", VehicleRef_FullName)
                    .EndAggregate("VehicleRef")
                End If

                'Aggregate CustomerRef
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If

                'Aggregate ItemRef
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                'Aggregate ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                'Write the other elements
                If TripStartDate <> "" Then
                    ' QBFormatDate is called twice. If it returns an empty string, the element is
                    ' skipped rather than written empty.
                    If .QBFormatDate(TripStartDate) <> "" Then .CreateElement("TripStartDate", .QBFormatDate(TripStartDate))
                End If
                If TripEndDate <> "" Then
                    If .QBFormatDate(TripEndDate) <> "" Then .CreateElement("TripEndDate", .QBFormatDate(TripEndDate))
                End If
                'User may provide OdometerStart and OdometerEnd or TotalMiles, QuickBooks automatically calculates one of the 3 when a value for the remaining 2 is provided
                If OdometerStart <> "" And OdometerEnd <> "" And OdometerStart <> "0.00000" And OdometerEnd <> "0.00000" Then
                    .CreateElement("OdometerStart", .QBFormatDecimal(Decimal.Parse(OdometerStart)))
                    .CreateElement("OdometerEnd", .QBFormatDecimal(Decimal.Parse(OdometerEnd)))
                Else
                    ' An empty TotalMiles with incomplete odometer values writes no mileage
                    ' element at all.
                    If TotalMiles <> "" Then .CreateElement("TotalMiles", .QBFormatDecimal(Decimal.Parse(TotalMiles)))
                End If
                If Notes <> "" Then .CreateElement("Notes", Notes)
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)

            End With
            ' An empty string signals success, the same convention CheckBeforeSend_AddRq uses.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. VehicleMileage: " & gIDKEYUpdating, gMyName, False)
            NewError("VehicleMileage", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            ' Elements appended before the failure stay in gXmlBuilder, for example reference
            ' aggregates written before a Decimal.Parse error.
            Return ex.Message
        End Try
    End Function

#End Region

End Class
