' Builds a QBXML request as a list of string pieces, sends it through gmyRqPro.ProcessRequest and
' hands back the reply text. NewClear starts a request with the XML declaration, the DOCTYPE and
' the QBXML and QBXMLMsgsRq openers. Callers then add aggregates and elements, using the QBFormat
' helpers to shape values. NewSendRequest closes the two outer tags and calls SendToQB, which
' joins the pieces into strXML and leaves the reply or error text in the shared globals gResponse,
' gRequest and gResponseQBError. The piece buffer and the last opened tag name are instance state,
' so each instance builds one request at a time.
Imports SDKDB10.MySQLDB
Imports Enumerations
Imports System.Xml
Imports System.Threading.Thread
Imports System.Threading
Imports System.Threading.Timer
Imports System.Timers
Public Class XMLBLDR



	''' <summary>
	''' Joined request text, written only by BuildString, so it reflects the last request that
	''' SendToQB built rather than the pieces being added now.
	''' </summary>
	Private strXML As String
	''' <summary>
	''' Pieces are stored from index 1 upward; index 0 is left empty by Clear and skipped by
	''' BuildString.
	''' </summary>
	Private sXML() As String 'XML String array
	''' <summary>
	''' Count of stored pieces, which is also the highest used index of sXML.
	''' </summary>
	Private mArrCnt As Long 'Array Size  
	''' <summary>
	''' Holds only the most recent name opened; EndAggregate does not change it, so a second blank
	''' EndAggregate closes that same name again.
	''' </summary>
	Private mLastAggregate As String 'Used when Closing an Aggregate without a tagname  
	''' <summary>
	''' Reset by NewSendRequest and set by SendToQB once ProcessRequest has returned.
	''' </summary>
	Private RequestRequestQuickBooksReceived As Boolean = False
	Public WaitingRequestFromQuickBooksThread As System.Threading.Thread

	''' <summary>
	''' Returns strXML, which is empty until SendToQB has run BuildString at least once.
	''' </summary>
	Function GetXmlRequest() As String
		Return strXML
	End Function
	''' <summary>
	''' Wraps the filter in "&lt;Filter&gt;DateRangeFilter"; for example Filter "Transaction" gives
	''' FromTxnDate and ToTxnDate, "TransactionModified" gives FromModifiedDate and ToModifiedDate,
	''' and any other name gives From&lt;Filter&gt;Date and To&lt;Filter&gt;Date.
	''' </summary>
	Public Sub AddDateFilter(Filter As String, Optional FromDate As String = "", Optional ToDate As String = "", Optional DateMacro As qbDateMacro = qbDateMacro.Custom)
		OpenAggregateOnly(Filter & "DateRangeFilter")
		If DateMacro = qbDateMacro.Custom Then
			' An empty FromDate or the minimum-date sentinel string writes no lower bound, so the
			' range is open at that end.
			If FromDate <> "" And FromDate <> "0001-01-01 00:00:00" Then
				If Filter = "Modified" Then
					CreateElement("From" & Filter & "Date", FromDate)
				ElseIf Filter = "TransactionModified" Then
					CreateElement("FromModifiedDate", FromDate)
				ElseIf Filter = "Transaction" Then
					CreateElement("FromTxnDate", FromDate)
				Else
					CreateElement("From" & Filter & "Date", FromDate)
				End If
			End If

			' Comparing a String with Nothing in VB is the same as comparing it with "", so this
			' test matches the FromDate check.
			If ToDate <> Nothing And ToDate <> "0001-01-01 00:00:00" Then
				If Filter = "Modified" Then
					CreateElement("To" & Filter & "Date", ToDate)
				ElseIf Filter = "TransactionModified" Then
					CreateElement("ToModifiedDate", ToDate)
				ElseIf Filter = "Transaction" Then
					CreateElement("ToTxnDate", ToDate)
				Else
					CreateElement("To" & Filter & "Date", ToDate)
				End If

			End If
		Else
			' For any macro other than Custom, FromDate and ToDate are ignored and the macro code
			' is mapped to its QBXML tag through the shared enum table.
			CreateElement("DateMacro", gEnum.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumXMLtagByCode(DateMacro))
		End If
		EndAggregate(Filter & "DateRangeFilter")
	End Sub
	''' <summary>
	''' Rounds to five places and always prints five decimals; Math.Round on Decimal rounds halves
	''' to even, so 1.2345650 becomes "1.23456".
	''' </summary>
	Public Function QBFormatDecimal(_decimal As Decimal) As String
		Try
			Return Format(Math.Round(_decimal, 5), "#######0.00000")
		Catch ex As Exception
			glog.LogEntry(gError, Err.Description, gMyName)
			Return "0.00"
		End Try
	End Function

	''' <summary>
	''' Two-place version for totals; 2.345 rounds to even as 2.34 and 7 prints as "7.00".
	''' </summary>
	Public Function QBFormatDecimalTotal(_decimal As Decimal) As String
		Try
			Return Format(Math.Round(_decimal, 2), "#######0.00")
		Catch ex As Exception
			glog.LogEntry(gError, Err.Description, gMyName)
			Return "0.00"
		End Try
	End Function
	''' <summary>
	''' The pattern prints at least one digit with no separators, so 0 gives "0" and 1234 gives
	''' "1234".
	''' </summary>
	Public Function QBFormatInteger(_integer As Integer) As String
		Try
			Return Format(_integer, "#########0")
		Catch ex As Exception
			glog.LogEntry(gError, Err.Description, gMyName)
			Return "0"
		End Try
	End Function
	Public Function QBFormatPrice(_decimal As Decimal) As String
		Try
			Return Format(Math.Round(_decimal, 5), "#######0.00000")
		Catch ex As Exception
			glog.LogEntry(gError, Err.Description, gMyName)
			Return "0.00"
		End Try
	End Function
	''' <summary>
	''' Only the exact strings "1" and "True" map to "1"; anything else, including an empty string,
	''' gives "0".
	''' </summary>
	Public Function QBFormatBoolean(_val As String) As String
		If _val = "1" Or _val = "True" Then
			Return "1"
		Else
			Return "0"
		End If
	End Function
	''' <summary>
	''' Returns "" for an empty value, the sentinel string or text that Date.TryParse rejects, so
	''' callers can test the result for "" before writing an element.
	''' </summary>
	Public Function QBFormatDate(d As String) As String
		Try
			If d = Nothing Or d = "0001-01-01 00:00:00" Then Return ""
			Dim mydate As Date
			If Date.TryParse(d, mydate) Then
				Return Format(mydate, "yyyy-MM-dd")
			Else
				Return ""
			End If
		Catch ex As Exception
			glog.LogEntry(gError, Err.Description, gMyName)
			Return ""
		End Try
	End Function

	Public Function QBFormatDateTime(d As String) As String
		Try
			If d = Nothing Or d = "0001-01-01 00:00:00" Then Return ""
			Dim mydate As Date
			If Date.TryParse(d, mydate) Then
				' TimeSerial keeps only the time of day on the default date, so it equals Nothing
				' only when the time is exactly 00:00:00.
				Dim todaylessthanhour As Date = TimeSerial(Hour(mydate), Minute(mydate), Second(mydate))
				' A value at midnight is written as a date alone; any other time is written with a
				' T and HH:mm:ss.
				If todaylessthanhour = Nothing Then
					Return Format(mydate, "yyyy-MM-dd")
				Else
					Return Format(mydate, "yyyy-MM-ddTHH:mm:ss")
				End If
			Else
				Return ""
			End If
		Catch ex As Exception
			glog.LogEntry(gError, Err.Description, gMyName)
			Return ""
		End Try
	End Function

	''' <summary>
	''' Grows the array by one slot on every call with ReDim Preserve, so the new piece always lands
	''' at index mArrCnt.
	''' </summary>
	Private Sub AddString(ByVal s As String)
		mArrCnt = mArrCnt + 1
		ReDim Preserve sXML(0 To mArrCnt)
		sXML(mArrCnt) = s
	End Sub

	''' <summary>
	''' Writes only the opening tag, and the caller must close it with EndAggregate. Attribute
	''' values here are written as given, unlike OpenAggregate, which passes its value through
	''' ValidateString.
	''' </summary>
	Public Sub OpenAggregateOnly(ByVal TagName As String, Optional ByVal MetaData As String = "", Optional ByVal Iterator As String = "", Optional ByVal IteratorId As String = "")
		'Open Aggregate without an attribute
		mLastAggregate = TagName
		' iterator and iteratorID are written only when MetaData is non-empty, and iteratorID only
		' when IteratorId is non-empty; otherwise a bare tag is written.
		If MetaData <> "" Then
			If IteratorId <> "" Then
				AddString("<" & TagName & " metaData=" & Chr(34) & MetaData & Chr(34) & " iterator=" & Chr(34) & Iterator & Chr(34) & " iteratorID=" & Chr(34) & IteratorId & Chr(34) & " >")
			Else
				If Iterator <> "" Then
					AddString("<" & TagName & " metaData=" & Chr(34) & MetaData & Chr(34) & " iterator=" & Chr(34) & Iterator & Chr(34) & " >")
				Else
					AddString("<" & TagName & " metaData=" & Chr(34) & MetaData & Chr(34) & ">")
				End If

			End If
		Else
			AddString("<" & TagName & ">")
		End If
	End Sub

	''' <summary>
	''' Leaves one empty slot at index 0, so the next AddString writes to index 1.
	''' </summary>
	Public Sub Clear()
		'Reset String and Array to zero 
		mArrCnt = 0
		ReDim sXML(0)
	End Sub

	''' <summary>
	''' Clears first, so anything built before is dropped. The DOCTYPE carries gQBXmlVersion, which
	''' must be set before this runs.
	''' </summary>
	Public Sub CreateTop()
		Clear()
		AddString("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?><!DOCTYPE QBXML PUBLIC '-" & Chr(47) & Chr(47) & "INTUIT" & Chr(47) & Chr(47) & "DTD QBXML QBD " & gQBXmlVersion & Chr(47) & Chr(47) & "EN' >")
	End Sub
	''' <summary>
	''' Open Aggregate with Attribute
	''' </summary>
	''' <param name="TagName"></param>
	''' <param name="Attrib"></param>
	''' <param name="Value"></param>
	''' <remarks></remarks>

	Public Sub OpenAggregate(ByVal TagName As String, ByVal Attrib As String, ByVal Value As String)
		' The value is escaped but the tag and attribute names are not, and spaces surround the
		' equals sign.
		mLastAggregate = TagName
		AddString("<" & TagName & " " & Attrib & " = " & Chr(34) & ValidateString(Value) & Chr(34) & ">")
	End Sub

	''' <summary>
	''' Must be paired with NewSendRequest, which closes the QBXMLMsgsRq and QBXML opened here;
	''' opening continueOnError sets how the message set handles a failing request.
	''' </summary>
	Public Sub NewClear()
		'Reset String and Array to zero 
		Clear()
		CreateTop()
		OpenAggregateOnly("QBXML")
		OpenAggregate("QBXMLMsgsRq", "onError", "continueOnError")
	End Sub
	''' <summary>
	''' Excape Quotes for QuickBooks
	''' </summary>
	''' <param name="_value">Validated String</param>
	''' <remarks></remarks>
	Private Function ValidateString(ByVal _value As String) As String
		Dim strMessage As String
		strMessage = _value
		' An empty value returns at once and is written as an empty element.
		If strMessage = "" Then
			ValidateString = "" 'Treat as Nullable nothing
			Exit Function
		End If
		' The ampersand must be replaced first; otherwise the & in every entity added by the later
		' steps would be escaped again as &amp;.
		strMessage = Replace(strMessage, "&", "&amp;")
		strMessage = Replace(strMessage, "!", "&#33;")
		strMessage = Replace(strMessage, ">", "&gt;")
		strMessage = Replace(strMessage, Chr(34), "&quot;")
		strMessage = Replace(strMessage, "'", "&apos;")
		strMessage = Replace(strMessage, "<", "&lt;")
		strMessage = Replace(strMessage, "@", "&#64;")
		strMessage = Replace(strMessage, "€", "&#128;") '   '&#x20AC;
		strMessage = Replace(strMessage, "", "&#129;") '     '&#x81;
		strMessage = Replace(strMessage, "‚", "&#130;") '   '&#x201A;
		strMessage = Replace(strMessage, "ƒ", "&#131;") '    '&#x192;
		strMessage = Replace(strMessage, "„", "&#132;") '    '&#x201E;
		strMessage = Replace(strMessage, "…", "&#133;") '    '&#x2026;
		strMessage = Replace(strMessage, "†", "&#134;") '    '&#x2020;
		strMessage = Replace(strMessage, "‡", "&#135;") '    '&#x2021;
		strMessage = Replace(strMessage, "ˆ", "&#136;") '    '&#x2C6;
		strMessage = Replace(strMessage, "‰", "&#137;") '    '&#x2030;
		strMessage = Replace(strMessage, "Š", "&#138;") '   '&#x160;
		strMessage = Replace(strMessage, "‹", "&#139;") '    '&#x2039;
		strMessage = Replace(strMessage, "Œ", "&#140;") '    ' &#x152;
		strMessage = Replace(strMessage, ChrW(&H8D), "&#141;") '     '&#x8D;
		strMessage = Replace(strMessage, "Ž", "&#142;") '    ' &#x17D;
		strMessage = Replace(strMessage, ChrW(&H8F), "&#143;") '     '&#x8F;
		strMessage = Replace(strMessage, ChrW(&H90), "&#144;") '     '&#x90;
		strMessage = Replace(strMessage, "‘", "&#145;") '    '&#x2018;
		strMessage = Replace(strMessage, "’", "&#146;") '    '&#x2019;
		strMessage = Replace(strMessage, "•", "&#149;") '    '&#x2022;
		strMessage = Replace(strMessage, "–", "&#150;") '    '&#x2013;
		strMessage = Replace(strMessage, "—", "&#151;") '    '&#x2014;
		strMessage = Replace(strMessage, "˜", "&#152;") '    '&#x2DC;
		strMessage = Replace(strMessage, "™", "&#153;") '    '&#x2122;
		strMessage = Replace(strMessage, "š", "&#154;") '   '&#x161;
		strMessage = Replace(strMessage, "›", "&#155;") '    '&#x203A;
		strMessage = Replace(strMessage, "œ", "&#156;") '   '&#x153;
		strMessage = Replace(strMessage, "ž", "&#158;") '    '&#x17E;
		strMessage = Replace(strMessage, "Ÿ", "&#159;") '    '&#x178;
		'160	A0	00A0	NO-BREAK SPACE
		strMessage = Replace(strMessage, ChrW(160), "&#160;")
		strMessage = Replace(strMessage, "¡", "&#161;")
		strMessage = Replace(strMessage, "¢", "&#162;")
		strMessage = Replace(strMessage, "£", "&#163;")
		strMessage = Replace(strMessage, "¤", "&#164;")
		strMessage = Replace(strMessage, "¥", "&#165;")
		strMessage = Replace(strMessage, "¦", "&#166;")
		strMessage = Replace(strMessage, "§", "&#167;")
		strMessage = Replace(strMessage, "¨", "&#168;")
		strMessage = Replace(strMessage, "©", "&#169;")
		strMessage = Replace(strMessage, "ª", "&#170;")
		strMessage = Replace(strMessage, "«", "&#171;")
		strMessage = Replace(strMessage, "¬", "&#172;")
		strMessage = Replace(strMessage, ChrW(&HAD), "&#173;")
		strMessage = Replace(strMessage, "®", "&#174;")
		strMessage = Replace(strMessage, "¯", "&#175;")
		strMessage = Replace(strMessage, "°", "&#176;")
		strMessage = Replace(strMessage, "±", "&#177;")
		strMessage = Replace(strMessage, "²", "&#178;")
		strMessage = Replace(strMessage, "³", "&#179;")
		strMessage = Replace(strMessage, "´", "&#180;")
		strMessage = Replace(strMessage, "µ", "&#181;")
		strMessage = Replace(strMessage, "¶", "&#182;")
		strMessage = Replace(strMessage, "·", "&#183;")
		strMessage = Replace(strMessage, "¸", "&#184;")
		strMessage = Replace(strMessage, "¹", "&#185;")
		strMessage = Replace(strMessage, "º", "&#186;")
		strMessage = Replace(strMessage, "»", "&#187;")
		strMessage = Replace(strMessage, "¼", "&#188;")
		strMessage = Replace(strMessage, "½", "&#189;")
		strMessage = Replace(strMessage, "¾", "&#190;")
		strMessage = Replace(strMessage, "¿", "&#191;")
		strMessage = Replace(strMessage, "À", "&#192;")
		strMessage = Replace(strMessage, "Á", "&#193;")
		strMessage = Replace(strMessage, "Â", "&#194;")
		strMessage = Replace(strMessage, "Ã", "&#195;")
		strMessage = Replace(strMessage, "Ä", "&#196;")
		strMessage = Replace(strMessage, "Å", "&#197;")
		strMessage = Replace(strMessage, "Æ", "&#198;")
		strMessage = Replace(strMessage, "Ç", "&#199;")
		strMessage = Replace(strMessage, "È", "&#200;")
		strMessage = Replace(strMessage, "É", "&#201;")
		strMessage = Replace(strMessage, "Ê", "&#202;")
		strMessage = Replace(strMessage, "Ë", "&#203;")
		strMessage = Replace(strMessage, "Ì", "&#204;")
		strMessage = Replace(strMessage, "Í", "&#205;")
		strMessage = Replace(strMessage, "Î", "&#206;")
		strMessage = Replace(strMessage, "Ï", "&#207;")
		strMessage = Replace(strMessage, "Ð", "&#208;")
		strMessage = Replace(strMessage, "Ñ", "&#209;")
		strMessage = Replace(strMessage, "Ò", "&#210;")
		strMessage = Replace(strMessage, "Ó", "&#211;")
		strMessage = Replace(strMessage, "Ô", "&#212;")
		strMessage = Replace(strMessage, "Õ", "&#213;")
		strMessage = Replace(strMessage, "Ö", "&#214;")
		strMessage = Replace(strMessage, "×", "&#215;")
		strMessage = Replace(strMessage, "Ø", "&#216;")
		strMessage = Replace(strMessage, "Ù", "&#217;")
		strMessage = Replace(strMessage, "Ú", "&#218;")
		strMessage = Replace(strMessage, "Û", "&#219;")
		strMessage = Replace(strMessage, "Ü", "&#220;")
		strMessage = Replace(strMessage, "Ý", "&#221;")
		strMessage = Replace(strMessage, "Þ", "&#222;")
		strMessage = Replace(strMessage, "ß", "&#223;")
		strMessage = Replace(strMessage, "à", "&#224;")
		strMessage = Replace(strMessage, "á", "&#225;")
		strMessage = Replace(strMessage, "â", "&#226;")
		strMessage = Replace(strMessage, "ã", "&#227;")
		strMessage = Replace(strMessage, "ä", "&#228;")
		strMessage = Replace(strMessage, "å", "&#229;")
		strMessage = Replace(strMessage, "æ", "&#230;")
		strMessage = Replace(strMessage, "ç", "&#231;")
		strMessage = Replace(strMessage, "è", "&#232;")
		strMessage = Replace(strMessage, "é", "&#233;")
		strMessage = Replace(strMessage, "ê", "&#234;")
		strMessage = Replace(strMessage, "ë", "&#235;")
		strMessage = Replace(strMessage, "ì", "&#236;")
		strMessage = Replace(strMessage, "í", "&#237;")
		strMessage = Replace(strMessage, "î", "&#238;")
		strMessage = Replace(strMessage, "ï", "&#239;")
		strMessage = Replace(strMessage, "ð", "&#240;")
		strMessage = Replace(strMessage, "ñ", "&#241;")
		strMessage = Replace(strMessage, "ò", "&#242;")
		strMessage = Replace(strMessage, "ó", "&#243;")
		strMessage = Replace(strMessage, "ô", "&#244;")
		strMessage = Replace(strMessage, "õ", "&#245;")
		strMessage = Replace(strMessage, "ö", "&#246;")
		strMessage = Replace(strMessage, "÷", "&#247;")
		strMessage = Replace(strMessage, "ø", "&#248;")
		strMessage = Replace(strMessage, "ù", "&#249;")
		strMessage = Replace(strMessage, "ú", "&#250;")
		strMessage = Replace(strMessage, "û", "&#251;")
		strMessage = Replace(strMessage, "ü", "&#252;")
		strMessage = Replace(strMessage, "ý", "&#253;")
		strMessage = Replace(strMessage, "þ", "&#254;")
		strMessage = Replace(strMessage, "ÿ", "&#255;")


		'Finished
		ValidateString = strMessage
	End Function


	''' <summary>
	''' Create Tagname with value
	''' </summary>
	''' <param name="TagName"></param>
	''' <param name="Value"></param>
	''' <remarks></remarks>
	Public Sub CreateElement(ByVal TagName As String, ByVal Value As String)
		' The value is escaped through ValidateString, while the tag name is used as given.
		AddString("<" & TagName & ">" & ValidateString(Value) & "</" & TagName & ">")
	End Sub
	''' <summary>
	''' Add Closing Aggegate
	''' </summary>
	''' <param name="TagName"></param>
	''' <remarks></remarks>
	Public Sub EndAggregate(Optional ByVal TagName As String = "")
		'If Empty then use last aggregate
		If TagName = "" Then TagName = mLastAggregate
		' A blank TagName falls back to mLastAggregate, the most recent tag opened by either
		' OpenAggregate method.
		AddString("</" & TagName & ">")
	End Sub
	''' <summary>
	''' Sums the piece lengths, allocates the whole string once and copies each piece in with the
	''' Mid statement, which avoids building it by repeated concatenation.
	''' </summary>
	Private Sub BuildString()
		'Build the Array into a String
		Dim i As Long, sLen As Long, cPos As Long
		Dim strTmp As String
		'Get Length of Array
		For i = 1 To mArrCnt
			sLen = sLen + Len(sXML(i))
		Next i
		' With pieces "<A>", "x" and "</A>" the length is 3+1+4=8, and the pieces start at
		' positions 1, 4 and 5.
		strXML = Space(sLen)
		cPos = 1
		For i = 1 To mArrCnt
			strTmp = sXML(i)
			Mid(strXML, cPos, Len(strTmp)) = strTmp
			cPos = cPos + Len(strTmp)
		Next i
	End Sub
	''' <summary>
	''' Raising this event runs the handler below, which aborts WaitingRequestFromQuickBooksThread.
	''' </summary>
	Public Event RequestQuickBooks(_connection As Boolean)

	Private Sub WaitingRequestFromQuickBooksEvent() Handles Me.RequestQuickBooks
		' Abort raises a ThreadAbortException on that thread, whose "Thread was being aborted"
		' message the catch blocks in NewSendRequest and SendToQB treat as a silent exit.
		WaitingRequestFromQuickBooksThread.Abort()
	End Sub
	''' <summary>
	''' Checks the clock in a tight loop until the minute changes. Starting at minute 10 it stops at
	''' minute 11, which is anywhere from under a second to sixty seconds later.
	''' </summary>
	Private Sub WaitingOnQuickBooks()
		Dim myCurrentMinute As Integer = DateTime.Now.Minute
		Dim myALittleLater As Integer = myCurrentMinute + 1
		Dim myResponseIsEmpty As Boolean = False

		While myResponseIsEmpty = False
			' The second test covers the hour wrap: starting at minute 59 the target is 60, which
			' Minute never reaches, so the loop ends when the minute drops back to 0.
			If DateTime.Now.Minute >= myALittleLater Or DateTime.Now.Minute < myCurrentMinute Then
				myResponseIsEmpty = True
			Else
				myResponseIsEmpty = False
			End If
		End While
	End Sub

	''' <summary>
	''' Returns the reply text. Because SendToQB catches its own errors and leaves the exception
	''' message in gResponse, a failed send still returns that message here rather than "".
	''' </summary>
	Public Function NewSendRequest() As String

		Try
			If gCancel Then Return ""
			RequestRequestQuickBooksReceived = False
			Dim myStringRequest As String = ""
			gResponse = ""
			' Closes the two outer tags opened by NewClear; called without NewClear first, the
			' request would carry closing tags with no openers.
			EndAggregate("QBXMLMsgsRq")
			EndAggregate("QBXML")
			SendToQB()
			Return gResponse
		Catch ex As Exception
			gResponse = ""
			gStatusMessage = ex.Message
			' A thread abort or a cancel returns "" without logging; other errors are logged and
			' recorded through NewError.
			If ex.Message.Contains("Thread was being aborted") Or gCancel Then
				Return ""
			End If
			glog.LogEntry(gError, ex.Message, gMyName)
			NewError(GlobalVariable.gCurrentTableNameDB, "NewSendRequest", ex.Message)
			Return ""
		End Try
	End Function


	''' <summary>
	''' Process Current QBXML in Memory
	''' </summary>
	''' <remarks></remarks>
	Public Sub SendToQB()
		' Joins the buffer, records the request in gRequest and sends it with the session ticket
		' in gTicket.
		Dim strX As String = ""
		Try
			If gCancel Then Exit Sub
			gResponseQBError = ""
			BuildString()
			gRequest = strXML

			strX = gmyRqPro.ProcessRequest(gTicket, strXML)
			RequestRequestQuickBooksReceived = True
			gResponse = strX
			If gResponse.Contains("Data at the root level") Then glog.LogEntry(gError, "Data at the root level. SendToQB - Request: " & gRequest, gMyName)
			gResponseQBError = ""
			' Clear runs only after a reply arrives, so after an exception the pieces stay in the
			' buffer until the next Clear or CreateTop.
			Clear()
		Catch ex As Exception
			' The exception text becomes the response, so callers see the error message in
			' gResponse.
			gResponse = ex.Message
			If ex.Message.Contains("Thread was being aborted") Or gCancel Then
				Exit Sub
			End If
			If gResponse.Contains("Data at the root level") Then glog.LogEntry(gError, "Data at the root level. SendToQB - Request: " & gRequest, gMyName)
			' Errors are sorted by message text: internal or unexpected errors also set
			' gInternalQuickBooksError, an unsupported QBXML version is logged as a warning, a bad
			' ticket gets its own log entry, and anything else logs the full request and reply and
			' calls NewError; every branch stores the message in gResponseQBError.
			If ex.Message.Contains("internal QuickBooks error occurred") Or ex.Message.Contains("Unexpected error") Then
				gResponseQBError = ex.Message
				gInternalQuickBooksError = True
			ElseIf ex.Message.Contains("The version of QBXML that was requested is not supported or is unknown") Then
				glog.LogEntry(gWarning, GlobalVariable.gCurrentTableNameDB & " is not supported on this version of QuickBooks", gMyName)
				gResponseQBError = ex.Message
			ElseIf ex.Message.Contains("The ticket parameter is invalid") Then
				glog.LogEntry(gError, "The ticket parameter error was thrown. This happens when while IxlaTra Desktop was querying QuickBooks, another instance of QuickBooks was open using the same QuickBooks user that IxlaTra Desktop is using." & ex.Message, gMyName)
				gResponseQBError = ex.Message
			Else
				glog.LogEntry(gError, gIDKEYUpdating & ". QBRequest: " & strXML & ". QBResponse: " & strX & ". Error: " & ex.Message, gMyName)
				NewError(GlobalVariable.gCurrentTableNameDB, "SendToQB", gIDKEYUpdating & ". Error: " & ex.Message)
				gResponseQBError = ex.Message
			End If

		End Try
	End Sub

End Class
