''' <summary>
''' Holds one list-merge request and its response fields. Empty strings mean "not set" throughout.
''' </summary>
Public Class ListMerge
    Public ListMergeType As String = ""
    ''' <summary>MergeFrom / ListID -and- MergeFrom / EditSequence, at least one of these must be specified</summary>
    Public MergeFrom_ListID As String = ""
    ''' <summary>MergeFrom / ListID -and- MergeFrom / EditSequence, at least one of these must be specified</summary>
    Public MergeFrom_EditSequence As String = ""

    ''' <summary>MergeTo / ListID -and- MergeTo / EditSequence, at least one of these must be specified</summary>
    Public MergeTo_ListID As String = ""
    ''' <summary>MergeTo / ListID -and- MergeTo / EditSequence, at least one of these must be specified</summary>
    Public MergeTo_EditSequence As String = ""

    Public SameShipAddrOk As String = ""

    ''' <summary>
    ''' These response fields are filled only from the database. BuildXml_MergeRq never writes them.
    ''' </summary>
    Public MergedFrom_ListID As String = ""
    Public MergedFrom_TimeDeleted As String = ""
    Public MergedFrom_FullName As String = ""
    Public MergedTo_ListID As String = ""
    Public MergedTo_TimeCreated As String = ""
    Public MergedTo_TimeModified As String = ""
    Public MergedTo_EditSequence As String = ""
    Public MergedTo_FullName As String = ""

    ''' <summary>
    ''' SetDataFromDB stores this value in lowercase.
    ''' </summary>
    Public Operation As String = "" 'Created Modified Deleted Merged=Merge

    '========================================= PARSE/POPULATE METHODS ================================

    Sub SetDataFromDB(ByRef dr As Object, ByRef counterMergeRecord As Integer)
        ' Errors are logged and recorded, not rethrown. Fields read before the failing column keep
        ' their new values and later ones keep their old values. The counter is not raised if the
        ' failure comes before the Operation check.
        Try

            ' DBNull becomes an empty string, and BuildXml_MergeRq treats an empty string as
            ' "leave the element out".
            If IsDBNull(dr("ListMergeType")) Then
                Me.ListMergeType = ""
            Else
                ' Column values are assigned to String fields, so non-string columns are converted
                ' on assignment.
                Me.ListMergeType = dr("ListMergeType")
            End If

            'Op #1
            If IsDBNull(dr("MergeFrom_ListID")) Then
                Me.MergeFrom_ListID = ""
            Else
                Me.MergeFrom_ListID = dr("MergeFrom_ListID")
            End If
            'Op #1
            If IsDBNull(dr("MergeFrom_EditSequence")) Then
                Me.MergeFrom_EditSequence = ""
            Else
                Me.MergeFrom_EditSequence = dr("MergeFrom_EditSequence")
            End If

            'Op #2
            If IsDBNull(dr("MergeTo_ListID")) Then
                Me.MergeTo_ListID = ""
            Else
                Me.MergeTo_ListID = dr("MergeTo_ListID")
            End If
            'Op #2
            If IsDBNull(dr("MergeTo_EditSequence")) Then
                Me.MergeTo_EditSequence = ""
            Else
                Me.MergeTo_EditSequence = dr("MergeTo_EditSequence")
            End If

            If IsDBNull(dr("SameShipAddrOk")) Then
                Me.SameShipAddrOk = ""
            Else
                Me.SameShipAddrOk = dr("SameShipAddrOk")
            End If

            '==========================================RESPONSE FIELDS========================================
            If IsDBNull(dr("MergedFrom_ListID")) Then
                Me.MergedFrom_ListID = ""
            Else
                Me.MergedFrom_ListID = dr("MergedFrom_ListID")
            End If

            If IsDBNull(dr("MergedFrom_TimeDeleted")) Then
                Me.MergedFrom_TimeDeleted = ""
            Else
                Me.MergedFrom_TimeDeleted = dr("MergedFrom_TimeDeleted")
            End If

            If IsDBNull(dr("MergedFrom_FullName")) Then
                Me.MergedFrom_FullName = ""
            Else
                Me.MergedFrom_FullName = dr("MergedFrom_FullName")
            End If

            If IsDBNull(dr("MergedTo_ListID")) Then
                Me.MergedTo_ListID = ""
            Else
                Me.MergedTo_ListID = dr("MergedTo_ListID")
            End If

            If IsDBNull(dr("MergedTo_TimeCreated")) Then
                Me.MergedTo_TimeCreated = ""
            Else
                Me.MergedTo_TimeCreated = dr("MergedTo_TimeCreated")
            End If

            If IsDBNull(dr("MergedTo_TimeModified")) Then
                Me.MergedTo_TimeModified = ""
            Else
                Me.MergedTo_TimeModified = dr("MergedTo_TimeModified")
            End If

            If IsDBNull(dr("MergedTo_EditSequence")) Then
                Me.MergedTo_EditSequence = ""
            Else
                Me.MergedTo_EditSequence = dr("MergedTo_EditSequence")
            End If

            If IsDBNull(dr("MergedTo_FullName")) Then
                Me.MergedTo_FullName = ""
            Else
                Me.MergedTo_FullName = dr("MergedTo_FullName")
            End If

            If IsDBNull(dr("Operation")) Then
                Me.Operation = ""
            Else
                ' Operation is stored in lowercase, so later checks against it must use lowercase
                ' text.
                Me.Operation = LCase(dr("Operation"))
                ' Only an Operation of exactly "merge" after lowercasing is counted, so "Merge"
                ' and "MERGE" count but "Merged" does not.
                If Operation = "merge" Then
                    counterMergeRecord += 1
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ListMerge: " & gIDKEYUpdating, gMyName, False)
            NewError("ListMerge", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '''============================================= BUILD XML STRING ========================================


    '<MergeFrom>
    'Optional wrapper, no attributes or text, optional

    '<ListID metaData="Optional">IDTYPE [0..1] </ListID>
    'Optional element, may repeat, optional

    '<EditSequence>STRTYPE [0..1] </EditSequence>
    'Optional element, may repeat, optional

    'Semantic validations:
    '1. One of the ListID or EditSequence must be specified.
    '</MergeFrom>

    '<MergeTo>
    'Optional wrapper, no attributes or text, optional

    '<ListID metaData="Optional">IDTYPE [0..1] </ListID>
    'Optional element, may repeat, optional

    '<EditSequence>STRTYPE [0..1] </EditSequence>
    'Optional element, may repeat, optional

    'Semantic validations:

    '1. One of the ListID or EditSequence must be specified.
    '</MergeTo>

    '<SameShipAddrOk>BOOLTYPE [0..1] </SameShipAddrOk>

    Function BuildXml_MergeRq() As String
        ' The XML is appended to the shared gXmlBuilder, not returned. An empty return means
        ' success; otherwise the exception message is returned.
        Try
            '	    <QBXMLMsgsRq onError="continueOnError">
            '		    <ListMergeRq requestID="5">
            '			    <ListMergeType>Customer</ListMergeType>
            '			    <MergeFrom>
            '				    <ListID>80000001-1234567890</ListID>
            '			    </MergeFrom>
            '			    <MergeTo>
            '				    <ListID>80000007-1254322345</ListID>
            '			    </MergeTo>
            '			    <SameShipAddrOk>1</SameShipAddrOk>
            '		    </ListMergeRq>
            '	    </QBXMLMsgsRq>

            With gXmlBuilder

                ' Elements are appended in the order of the sample request above. Keep that order
                ' when adding elements.
                If ListMergeType <> "" Then
                    .CreateElement("ListMergeType", ListMergeType)
                End If

                ' The wrapper is written only when ListID or EditSequence has a value, so an empty
                ' MergeFrom is never sent. If both are empty, the whole element is left out.
                If MergeFrom_ListID <> "" Or MergeFrom_EditSequence <> "" Then
                    .OpenAggregateOnly("MergeFrom", "", "", "")
                    If MergeFrom_ListID <> "" Then
                        .CreateElement("ListID", MergeFrom_ListID)
                    End If
                    If MergeFrom_EditSequence <> "" Then
                        .CreateElement("EditSequence", MergeFrom_EditSequence)
                    End If
                    .EndAggregate("MergeFrom")
                End If

                ' Same rule as MergeFrom: no empty MergeTo wrapper is ever written.
                If MergeTo_ListID <> "" Or MergeTo_EditSequence <> "" Then
                    .OpenAggregateOnly("MergeTo", "", "", "")
                    If MergeTo_ListID <> "" Then
                        .CreateElement("ListID", MergeTo_ListID)
                    End If
                    If MergeTo_EditSequence <> "" Then
                        .CreateElement("EditSequence", MergeTo_EditSequence)
                    End If
                    .EndAggregate("MergeTo")
                End If

                If SameShipAddrOk <> "" Then
                    ' The stored string goes through QBFormatBoolean rather than being written as
                    ' it is.
                    .CreateElement("SameShipAddrOk", .QBFormatBoolean(SameShipAddrOk))
                End If

            End With

            ' An empty string signals success to the caller.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_MergeRq. ListMerge: " & gIDKEYUpdating, gMyName, False)
            NewError("ListMerge", "BuildXml_MergeRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
