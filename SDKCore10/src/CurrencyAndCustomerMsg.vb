' Two record classes, Currency and CustomerMsg, each load one database row into string fields,
' check that the fields a request needs are filled, and write those fields as elements into the
' shared builder gXmlBuilder. The expected order is SetDataFromDB first, then the matching
' CheckBeforeSend method, then the BuildXml method. SetDataFromDB also sets the shared
' gIDKEYUpdating to the row's ListID, and every error handler in both classes quotes that value.
' Errors are never thrown to the caller: each method logs through glog, records the error with
' NewError, and the functions return the exception message instead.
Imports SDKDB10
''' <summary>
''' Every value is kept as a String, and an empty string means the value is absent: a NULL column
''' loads as "", and the builders skip any field that is "".
''' </summary>
Public Class Currency
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public CurrencyCode As String = ""
    Public ThousandSeparator As String = ""
    Public ThousandSeparatorGrouping As String = ""
    Public DecimalPlaces As String = ""
    Public DecimalSeparator As String = ""
    Public IsUserDefinedCurrency As String = ""
    Public ExchangeRate As String = ""
    Public AsOfDate As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Filled from the row's Operation column and always stored in lower case; no method in this
    ''' class reads it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' The row is late-bound, so each dr("Column") lookup and each implicit conversion to String is
    ''' resolved at run time. If a column is missing, the exception ends the method there: fields
    ''' already read keep their new values, later fields keep whatever they held before, and the
    ''' catch block only logs it.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' ListID   Nvarchar(30)
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set right after ListID is read, so any error raised later in this row, or in the
            ' check and build methods that follow, is logged under this record's ListID.
            gIDKEYUpdating = ListID

            ' TimeCreated
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            ' TimeModified
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            ' EditSequence   Nvarchar(16)
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            ' Name   Nvarchar(Max)
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            ' IsActive   Nvarchar(1)
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            ' CurrencyCode
            If IsDBNull(dr("CurrencyCode")) Then
                CurrencyCode = ""
            Else
                CurrencyCode = dr("CurrencyCode")
            End If

            ' ThousandSeparator
            If IsDBNull(dr("ThousandSeparator")) Then
                ThousandSeparator = ""
            Else
                ThousandSeparator = dr("ThousandSeparator")
            End If

            ' ThousandSeparatorGrouping
            If IsDBNull(dr("ThousandSeparatorGrouping")) Then
                ThousandSeparatorGrouping = ""
            Else
                ThousandSeparatorGrouping = dr("ThousandSeparatorGrouping")
            End If

            ' DecimalPlaces
            If IsDBNull(dr("DecimalPlaces")) Then
                DecimalPlaces = ""
            Else
                DecimalPlaces = dr("DecimalPlaces")
            End If

            ' DecimalSeparator
            If IsDBNull(dr("DecimalSeparator")) Then
                DecimalSeparator = ""
            Else
                DecimalSeparator = dr("DecimalSeparator")
            End If


            ' IsUserDefinedCurrency 
            If IsDBNull(dr("IsUserDefinedCurrency")) Then
                IsUserDefinedCurrency = ""
            Else
                IsUserDefinedCurrency = dr("IsUserDefinedCurrency")
            End If

            ' ExchangeRate
            If IsDBNull(dr("ExchangeRate")) Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If

            ' AsofDate
            If IsDBNull(dr("AsOfDate")) Then
                AsOfDate = ""
            Else
                AsOfDate = dr("AsOfDate")
            End If


            ' UserData   Nvarchar(Max)
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If


            'Operation
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' LCase lower-cases the text whatever its spelling in the row; for example "Add"
                ' or "ADD" is stored as "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is reported to both the log and NewError and then dropped, so the caller
            ' cannot tell from this Sub whether the load worked.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Currency: " & gIDKEYUpdating, gMyName, False)
            NewError("Currency", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record can be sent and an error text otherwise. Each failed test appends
    ''' its sentence with no separator, so with both Name and CurrencyCode empty the result is the
    ''' two sentences joined directly, one after the other.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ResultString As String
            ResultString = ""


            If Name = "" Then
                ResultString &= "To add a Currency record, you need to enter a name."
            End If


            If CurrencyCode = "" Then
                ResultString &= "To add a Currency record, you need to enter a CurrencyCode."
            End If


            Return ResultString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Currency: " & gIDKEYUpdating, gMyName, False)
            NewError("Currency", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)

            ' The exception message goes back as the result, so a caller that treats any non-empty
            ' string as a failure also treats an exception here as a failure.
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' An update needs the record's identity and its current EditSequence. Both tests run, so an
    ''' empty result means both fields are filled, and one missing field gives exactly one sentence.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ResultString As String
            ResultString = ""

            If ListID = "" Then
                ResultString &= "To update a Currency record, you have to provide a valid ListID."
            End If

            If EditSequence = "" Then
                ResultString &= "To update a Currency record, you have to provide a valid EditSequence."
            End If
            Return ResultString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Currency: " & gIDKEYUpdating, gMyName, False)
            NewError("Currency", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes into the shared gXmlBuilder instead of returning XML, so the caller must have the
    ''' builder positioned inside the add request before calling. The return value is "" on success
    ''' or the exception message. ListID, the time stamps and EditSequence are never written here.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' ListID   Nvarchar(30)

                ' TimeCreated
                ' TimeModified

                ' EditSequence   Nvarchar(16)

                ' Name   32 Alphanumeric
                If Name <> "" Then
                    .CreateElement("Name", Name)
                End If

                ' IsActive   Nvarchar(1)
                If IsActive <> "" Then
                    ' IsActive is stored as a one-character text and is passed through the
                    ' builder's QBFormatBoolean rather than being written as it stands.
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                ' CurrencyCode
                If CurrencyCode <> "" Then
                    .CreateElement("CurrencyCode", CurrencyCode)
                End If

                ' CurrencyFormat
                If ThousandSeparator <> "" Or ThousandSeparatorGrouping <> "" Or DecimalPlaces <> "" Or DecimalSeparator <> "" Then
                    ' The CurrencyFormat block is opened only when at least one of its four fields
                    ' is set, so an all-empty format never produces an empty aggregate. For
                    ' example, with only DecimalPlaces = "2", the block contains just the
                    ' DecimalPlaces element.
                    .OpenAggregateOnly("CurrencyFormat", "", "", "")
                    ' ThousandSeparator
                    If ThousandSeparator <> "" Then
                        .CreateElement("ThousandSeparator", ThousandSeparator)
                    End If

                    ' ThousandSeparatorGrouping
                    If ThousandSeparatorGrouping <> "" Then
                        .CreateElement("ThousandSeparatorGrouping", ThousandSeparatorGrouping)
                    End If


                    ' DecimalPlaces
                    If DecimalPlaces <> "" Then
                        .CreateElement("DecimalPlaces", DecimalPlaces)
                    End If

                    ' DecimalSeparator
                    If DecimalSeparator <> "" Then
                        .CreateElement("DecimalSeparator", DecimalSeparator)
                    End If
                    ' Always reached once the aggregate is opened, unless an exception occurs, so
                    ' the opening and closing calls stay paired.
                    .EndAggregate("CurrencyFormat")
                End If


                ' IsUserDefinedCurrency 
                ' ExchangeRate
                ' AsOfDate
                ' UserData   Nvarchar(Max)
            End With
            ' Reached only after every element was written. IsUserDefinedCurrency, ExchangeRate,
            ' AsOfDate and UserData are loaded by SetDataFromDB but are not written by either
            ' builder.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Currency: " & gIDKEYUpdating, gMyName, False)
            NewError("Currency", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Follows the same layout as BuildXml_AddRq but begins with ListID and EditSequence, the two
    ''' fields that CheckBeforeSend_ModRq requires. Only non-empty fields are written, so a field
    ''' left blank in the row is left out of the request rather than sent as empty.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' ListID   Nvarchar(30)
                If ListID <> "" Then
                    ' Written ahead of every other element, and EditSequence follows it, so the
                    ' identifying pair comes first in the request.
                    .CreateElement("ListID", ListID)
                End If

                ' TimeCreated
                ' TimeModified

                ' EditSequence   Nvarchar(16)
                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If

                ' Name   32 Alphanumeric
                If Name <> "" Then
                    .CreateElement("Name", Name)
                End If

                ' IsActive   Nvarchar(1)
                If IsActive <> "" Then
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                ' CurrencyCode
                If CurrencyCode <> "" Then
                    .CreateElement("CurrencyCode", CurrencyCode)
                End If

                ' CurrencyFormat
                If ThousandSeparator <> "" Or ThousandSeparatorGrouping <> "" Or DecimalPlaces <> "" Or DecimalSeparator <> "" Then
                    .OpenAggregateOnly("CurrencyFormat", "", "", "")
                    ' ThousandSeparator
                    If ThousandSeparator <> "" Then
                        .CreateElement("ThousandSeparator", ThousandSeparator)
                    End If

                    ' ThousandSeparatorGrouping
                    If ThousandSeparatorGrouping <> "" Then
                        .CreateElement("ThousandSeparatorGrouping", ThousandSeparatorGrouping)
                    End If


                    ' DecimalPlaces
                    If DecimalPlaces <> "" Then
                        .CreateElement("DecimalPlaces", DecimalPlaces)
                    End If

                    ' DecimalSeparator
                    If DecimalSeparator <> "" Then
                        .CreateElement("DecimalSeparator", DecimalSeparator)
                    End If
                    ' Closes the aggregate opened above under the same condition, so a modify
                    ' request holds at most one CurrencyFormat block.
                    .EndAggregate("CurrencyFormat")
                End If


                ' IsUserDefinedCurrency 
                ' ExchangeRate
                ' AsOfDate
                ' UserData   Nvarchar(Max)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Currency:" & gIDKEYUpdating, gMyName, False)
            NewError("Currency", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function


End Class

''' <summary>
''' Holds the same identity, time-stamp and status fields as Currency, plus UserData, and uses the
''' same rule that "" means absent. It offers only the load, the add check and the add builder.
''' </summary>
Public Class CustomerMsg
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public UserData As String = ""

    Public Operation As String = ""

    ''' <summary>
    ''' Reads the columns in the same way as Currency.SetDataFromDB, including the rule that a
    ''' failed lookup stops the load and leaves the fields after it unchanged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' ListID   Nvarchar(30)
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Sets the shared gIDKEYUpdating, as Currency does, so errors logged later name this
            ' message record's ListID.
            gIDKEYUpdating = ListID

            ' TimeCreated
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            ' TimeModified
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            ' EditSequence   Nvarchar(16)
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            ' Name   Nvarchar(Max)
            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            ' IsActive   Nvarchar(1)
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If


            ' UserData   Nvarchar(Max)
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If


            'Operation
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Lower-cased exactly as in Currency, so "Add" and "add" end up as the same stored
                ' value.
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CustomerMsg: " & gIDKEYUpdating, gMyName, False)
            NewError("CustomerMsg", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Name is the only required field, so the result is either "" or that single sentence, unless
    ''' an exception message is returned instead.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ResultString As String
            ResultString = ""


            If Name = "" Then
                ResultString &= "To add a CustomerMsg record, you need to enter a name."
            End If

            Return ResultString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CustomerMsg: " & gIDKEYUpdating, gMyName, False)
            NewError("CustomerMsg", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes at most two elements into gXmlBuilder, Name and then IsActive, each only when its
    ''' field is non-empty. UserData is loaded but never written here.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' ListID   Nvarchar(30)

                ' TimeCreated
                ' TimeModified

                ' EditSequence   Nvarchar(16)

                ' Name   32 Alphanumeric
                If Name <> "" Then
                    .CreateElement("Name", Name)
                End If

                ' IsActive   Nvarchar(1)
                If IsActive <> "" Then
                    ' Uses the same QBFormatBoolean conversion as Currency, so IsActive is handled
                    ' the same way for both record types.
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If


                ' UserData   Nvarchar(Max)
            End With
            ' An empty result means both elements were written. Any other value is the text of the
            ' exception, which has already been logged and recorded.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CustomerMsg: " & gIDKEYUpdating, gMyName, False)
            NewError("CustomerMsg", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
