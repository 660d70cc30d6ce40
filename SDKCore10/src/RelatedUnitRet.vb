''' <summary>
''' Holds one related unit of measure (name, abbreviation, conversion ratio) tied to a parent record
''' through PARENT_IDKEY, with SeqNum as its position. SetDataFromDB loads the fields from a
''' database row, turning nulls into empty text or -1. CheckBeforeSend_AddRq collects messages about
''' missing required fields. BuildXml_AddRq writes the unit as a RelatedUnit aggregate into the
''' shared gXmlBuilder, so it lands inside whatever aggregate the caller has open.
''' </summary>
Public Class RelatedUnitRet
    Public Const TableNameQB As String = "RelatedUnit" 'QB table name, used for AddRq
    Public Const TableNameDB As String = "relatedunitret"
    Public Name As String = ""
    Public Abbreviation As String = ""
    Public ConversionRatio As String = ""
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number was read from the database.
    ''' </summary>
    Public SeqNum As Integer = -1
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("Abbreviation")) Then Abbreviation = "" Else Abbreviation = dr("Abbreviation")
            If IsDBNull(dr("ConversionRatio")) Then ConversionRatio = "" Else ConversionRatio = dr("ConversionRatio")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' A SeqNum that Integer.Parse rejects is only logged here, so the text fields already
            ' loaded are kept and SeqNum keeps its previous value, such as -1 on a fresh object.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. RelatedUnitRet", gMyName, False)
            NewError("RelatedUnitRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Messages are appended with no separator, so a blank Name and a blank Abbreviation yield two
    ''' sentences run together. An unchanged string means all three fields are present.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            If Name = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter a name."
            If Abbreviation = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter an Abbreviation."
            If ConversionRatio = "" Then BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter a ConversionRatio."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. RelatedUnitRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError("RelatedUnitRet", "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB, "", "", "") 'no attributes for aggregates
                ' Empty fields are left out entirely rather than written as empty elements.
                If Name <> "" Then .CreateElement("Name", Name)
                If Abbreviation <> "" Then .CreateElement("Abbreviation", Abbreviation)
                If ConversionRatio <> "" Then .CreateElement("ConversionRatio", ConversionRatio)
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. RelatedUnitRet", gMyName, False)
            NewError("RelatedUnitRet", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
End Class
