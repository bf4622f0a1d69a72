''' <summary>
''' Renders the HTML for a date, time or date-and-time field: a hidden input holding the value in
''' the server culture's format, an ISO year-month-day companion, optional hidden parts, a span
''' showing the value in the user's culture and, when editable, picker and clear icons whose onclick
''' handlers call client-side script. The constructor or the RequestInfo setter fixes the client
''' culture and server format. Callers then set properties such as targetDate, formElement or
''' extendedMeta before calling one of the three display functions. Those share one private
''' renderer, which first settles the span and element IDs, generating random ones when none were
''' given. The icon builder reuses those same IDs, so its scripts address the elements the renderer
''' wrote.
''' </summary>
Public Class EkDTSelector
    Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation
    Private m_formName As String = "0"
    Private m_formElement As String = ""
    Private m_spanId As String = ""
    Private m_strSpanAttributes As String = ""
    ''' <summary>
    ''' While True, each render replaces m_formElement with a new random ID. Setting formElement or
    ''' passing a non-empty element name clears it for the rest of this object's life.
    ''' </summary>
    Private m_bAutoGenElemName As Boolean = True
    ''' <summary>
    ''' Same rule as m_bAutoGenElemName, applied to the display span's ID.
    ''' </summary>
    Private m_bAutoGenSpanID As Boolean = True
    ''' <summary>
    ''' DateTime.MinValue means no date. The renderer then writes empty hidden values and shows
    ''' m_noDateMessage.
    ''' </summary>
    Private m_targetDate As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Replaced in the constructor by the localized message. It is also embedded in the clear
    ''' icon's script, so clearing shows the same text.
    ''' </summary>
    Private m_noDateMessage As String = "[None]"
    Private m_extendedMeta As Boolean = False
    ''' <summary>
    ''' Written into the ekv attribute of the main hidden input. Any value above zero also adds the
    ''' redvalidation class.
    ''' </summary>
    Private m_validationType As Integer = 0
    Private m_culture As System.Globalization.CultureInfo
    ''' <summary>
    ''' Client format drives the visible span text. Server format drives the main hidden input's
    ''' value.
    ''' </summary>
    Private m_ClientFormat As New System.Globalization.DateTimeFormatInfo
    Private m_ServerFormat As New System.Globalization.DateTimeFormatInfo
    Private m_cMsg As Jallavik.Cms.Common.EkMessageHelper
    Private m_ErrString As String

    Public Sub New(ByVal ReqInfo As Jallavik.Cms.Common.EkRequestInformation)
        Try
            Me.m_RequestInfo = ReqInfo
            ' Server format comes from the current thread culture at construction time, not from
            ' the request.
            Me.m_ServerFormat = System.Globalization.DateTimeFormatInfo.CurrentInfo
            'Culture
            Try
                ' If UserCulture does not make a valid culture, the catch falls back to culture
                ' 1033. Passing False ignores user overrides of that culture's settings.
                Me.m_culture = New System.Globalization.CultureInfo(m_RequestInfo.UserCulture, False)
            Catch
                Me.m_culture = New System.Globalization.CultureInfo(1033, False)
            End Try
            Me.m_ClientFormat = Me.m_culture.DateTimeFormat
            'Messages
            Me.m_cMsg = New Jallavik.Cms.Common.EkMessageHelper(ReqInfo)
            Me.m_noDateMessage = Me.m_cMsg.GetMessage("dtselect: no date")
        Catch ex As Exception
            ' Any failure, including one from the message helper, surfaces as a new Exception
            ' carrying only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Sub
    Public ReadOnly Property ServerTimeSeparator() As String
        Get
            Dim s As String
            s = m_ServerFormat.TimeSeparator
            Return s
        End Get
    End Property
    Public ReadOnly Property ServerDateSeparator() As String
        Get
            Dim s As String
            s = m_ServerFormat.DateSeparator()
            Return s
        End Get
    End Property
    Public ReadOnly Property ClientTimeSeparator() As String
        Get
            Dim s As String
            s = m_ClientFormat.TimeSeparator
            Return s
        End Get
    End Property
    Public ReadOnly Property ClientDateSeparator() As String
        Get
            Dim s As String
            s = m_ClientFormat.DateSeparator()
            Return s
        End Get
    End Property
    Public ReadOnly Property ClientShortDatePattern() As String
        Get
            Dim s As String
            s = m_ClientFormat.ShortDatePattern()
            Return s
        End Get
    End Property
    Public ReadOnly Property ClientLongDatePattern() As String
        Get
            Dim s As String
            s = m_ClientFormat.LongDatePattern()
            Return s
        End Get
    End Property
    Public ReadOnly Property ClientShortTimePattern() As String
        Get
            Dim s As String
            s = m_ClientFormat.ShortTimePattern()
            Return s
        End Get
    End Property
    Public ReadOnly Property ClientLongTimePattern() As String
        Get
            Dim s As String
            s = m_ClientFormat.LongTimePattern()
            Return s
        End Get
    End Property
    Public ReadOnly Property ServerShortDatePattern() As String
        Get
            Dim s As String
            s = m_ServerFormat.ShortDatePattern()
            Return s
        End Get
    End Property
    Public ReadOnly Property ServerShortTimePattern() As String
        Get
            Dim s As String
            s = m_ServerFormat.ShortTimePattern()
            Return s
        End Get
    End Property
    Public Property RequestInfo() As Jallavik.Cms.Common.EkRequestInformation
        Set(ByVal value As Jallavik.Cms.Common.EkRequestInformation)
            m_RequestInfo = value
            ' Unlike the constructor, there is no fallback culture here, so an invalid UserCulture
            ' throws from the setter. The message helper and no-date text stay as the constructor
            ' built them.
            Me.m_culture = New System.Globalization.CultureInfo(m_RequestInfo.UserCulture, False)
            Me.m_ClientFormat = Me.m_culture.DateTimeFormat
            Me.m_ServerFormat = System.Globalization.DateTimeFormatInfo.CurrentInfo
        End Set
        Get
            Return (m_RequestInfo)
        End Get
    End Property
    Public Property formName() As String
        Set(ByVal Value As String)
            m_formName = Value
        End Set
        Get
            Return (m_formName)
        End Get
    End Property
    Public Property formElement() As String
        Set(ByVal Value As String)
            m_formElement = Value
            ' Pins the name so UpdateIDs stops generating random ones.
            m_bAutoGenElemName = False
        End Set
        Get
            Return (m_formElement)
        End Get
    End Property
    Public Property spanId() As String
        Set(ByVal Value As String)
            m_spanId = Value
            ' Pins the span ID so UpdateIDs stops generating random ones.
            m_bAutoGenSpanID = False
        End Set
        Get
            Return (m_spanId)
        End Get
    End Property
    Public Property SpanAttributes() As String
        Set(ByVal Value As String)
            m_strSpanAttributes = Value
        End Set
        Get
            Return (m_strSpanAttributes)
        End Get
    End Property
    Public Property targetDate() As DateTime
        Set(ByVal Value As DateTime)
            ' MinValue passes through unrounded so it still matches the renderer's no-date test.
            ' Any other value is rounded to the nearest 5 minutes, e.g. 14:33 becomes 14:35 and
            ' 14:32 becomes 14:30.
            If DateTime.Compare(Value, DateTime.MinValue) = 0 Then
                m_targetDate = DateTime.MinValue
            Else
                m_targetDate = RoundMinutes(Value, 5)
            End If
        End Set
        Get
            Return (m_targetDate)
        End Get
    End Property
    Public Property extendedMeta() As Boolean
        Get
            Return (m_extendedMeta)
        End Get
        Set(ByVal Value As Boolean)
            m_extendedMeta = Value
        End Set
    End Property
    Public Property ValidationType() As Integer
        Get
            Return (m_validationType)
        End Get
        Set(ByVal Value As Integer)
            m_validationType = Value
        End Set
    End Property
    ''' <summary>
    ''' Rounds to the nearest multiple of minuteIncrement within the hour and leaves seconds as they
    ''' are. Only increments above 59 are rejected up front. Zero makes the Mod throw, and any
    ''' exception is rewrapped with the method prefix.
    ''' </summary>
    Public Function RoundMinutes(ByVal dateToRound As DateTime, ByVal minuteIncrement As Integer) As DateTime
        Try
            'make sure we have a increment to round to
            If minuteIncrement > 59 Then
                Throw New Exception("You can not round a minute to a number greater than 59")
            End If
            'Get the minute portion of our date
            Dim minuteNubmer As Integer = dateToRound.Minute
            'Clear out any number that is a multiple of our increment
            minuteNubmer = dateToRound.Minute Mod minuteIncrement
            'see if we are closer to the increment or the previous multiple(aka rounding up/down)
            If minuteNubmer < minuteIncrement / 2 Then
                ' The half comparison uses floating division. With increment 5, a remainder of 2
                ' (below 2.5) rounds down, so 10:07 becomes 10:05, while a remainder of 3 rounds
                ' up.
                dateToRound = dateToRound.AddMinutes(minuteNubmer * (-1))
            Else
                ' Rounding up can carry into the next hour or day: 23:58 with increment 5 adds 2
                ' minutes and lands on midnight of the following day.
                dateToRound = dateToRound.AddMinutes(minuteIncrement - minuteNubmer)
            End If
            Return dateToRound
        Catch ex As Exception
            Throw New Exception("[EkDtSelector->pRoundMinutes] " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The three public displays differ only in which of the date and time parts they ask the
    ''' shared renderer for.
    ''' </summary>
    Public Function displayCultureDate(ByVal isEditable As Boolean, Optional ByVal inSpanID As String = "", Optional ByVal inFormElemName As String = "") As String
        Return displayCultureDateTimeImpl(isEditable, inSpanID, inFormElemName, True, False)
    End Function
    Public Function displayCultureTime(ByVal isEditable As Boolean, Optional ByVal inSpanID As String = "", Optional ByVal inFormElemName As String = "") As String
        Return displayCultureDateTimeImpl(isEditable, inSpanID, inFormElemName, False, True)
    End Function
    Public Function displayCultureDateTime(ByVal isEditable As Boolean, Optional ByVal inSpanID As String = "", Optional ByVal inFormElemName As String = "") As String
        Return displayCultureDateTimeImpl(isEditable, inSpanID, inFormElemName, True, True)
    End Function
    Private Function displayCultureDateTimeImpl(ByVal isEditable As Boolean, ByVal inSpanID As String, ByVal inFormElemName As String, ByVal IncludeDate As Boolean, ByVal IncludeTime As Boolean) As String
        Dim strMsg As String = ""
        Dim strFormat As String = ""
        Dim strFormatedSubmitValue As String
        ' For add_event the span argument is dropped, so the span ID comes from spanId or a random
        ' ID instead.
        If (inSpanID = "add_event") Then '   For Add Events, dtselect.js uses its own span.
            UpdateIDs("", inFormElemName)
        Else
            UpdateIDs(inSpanID, inFormElemName) '       must set UpdateIDs() before displayCultureDate() so spanid gets properly set
        End If

        ' With no date, every hidden field is still written with an empty value, so the clear
        ' icon's script, which blanks the extended fields, finds each one it names.
        If DateTime.Compare(m_targetDate, DateTime.MinValue) = 0 OrElse DateTime.Compare(m_targetDate, System.DateTime.MinValue) = 0 Then
            strMsg &= "<input ekv=""" & CStr(Me.m_validationType) & """ type=""hidden"" name=""" & Me.m_formElement & """ id=""" & Me.m_formElement & """ value="""" "
            If Me.m_validationType > 0 Then
                strMsg &= "class=""redvalidation"""
            End If
            strMsg &= "/>" & vbCrLf
            strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_iso"" id=""" & Me.m_formElement & "_iso"" value="""" />" & vbCrLf
            ' Extended fields split the value into weekday, day, month number and year, and into
            ' hour and minute. Only the parts this field shows are written.
            If Me.m_extendedMeta Then
                If IncludeDate Then
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_dow"" id=""" & Me.m_formElement & "_dow"" value="""" />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_dom"" id=""" & Me.m_formElement & "_dom"" value="""" />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_monum"" id=""" & Me.m_formElement & "_monum"" value="""" />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_yrnum"" id=""" & Me.m_formElement & "_yrnum"" value="""" />"
                End If
                If IncludeTime Then
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_hr"" id=""" & Me.m_formElement & "_hr"" value="""" />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_mi"" id=""" & Me.m_formElement & "_mi"" value="""" />" & vbCrLf
                End If
            End If
        Else    '-- m_targetDate is defined; display it
            ' Hidden value format, in the server culture: d for short date, t for short time, g
            ' for short date plus short time.
            If (IncludeDate And (Not IncludeTime)) Then
                strFormat = "d"
            Else
                If (IncludeTime And (Not IncludeDate)) Then
                    strFormat = "t"
                Else
                    strFormat = "g"
                End If
            End If

            strMsg &= "<input ekv=""" & CStr(Me.m_validationType) & """ type=""hidden"" name=""" & Me.m_formElement & """ id=""" & Me.m_formElement & """ value=""" & Me.m_targetDate.ToString(strFormat, Me.m_ServerFormat) & """ "
            If Me.m_validationType > 0 Then
                strMsg &= "class=""redvalidation"""
            End If
            strMsg &= "/>" & vbCrLf

            ' The ISO field holds only year-month-day, even for time-only fields; e.g. year 987,
            ' month 3, day 7 gives 0987-03-07.
            strFormatedSubmitValue = FormatDateISO8601(CStr(Me.m_targetDate.Year), CStr(Me.m_targetDate.Month), CStr(Me.m_targetDate.Day))
            strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_iso"" id=""" & Me.m_formElement & "_iso"" value=""" & strFormatedSubmitValue & """ />" & vbCrLf

            If Me.m_extendedMeta Then
                If IncludeDate Then
                    ' CStr on the DayOfWeek enum yields its number, 0 for Sunday through 6 for
                    ' Saturday.
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_dow"" id=""" & Me.m_formElement & "_dow"" value=""" & CStr(Me.m_targetDate.DayOfWeek) & """ />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_dom"" id=""" & Me.m_formElement & "_dom"" value=""" & CStr(Me.m_targetDate.Day) & """ />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_monum"" id=""" & Me.m_formElement & "_monum"" value=""" & CStr(Me.m_targetDate.Month) & """ />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_yrnum"" id=""" & Me.m_formElement & "_yrnum"" value=""" & CStr(Me.m_targetDate.Year) & """ />"
                End If
                If IncludeTime Then
                    ' Hour is 0 to 23. Minute is a multiple of 5 because the targetDate setter
                    ' rounds it.
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_hr"" id=""" & Me.m_formElement & "_hr"" value=""" & CStr(Me.m_targetDate.Hour) & """ />"
                    strMsg &= "<input type=""hidden"" name=""" & Me.m_formElement & "_mi"" id=""" & Me.m_formElement & "_mi"" value=""" & CStr(Me.m_targetDate.Minute) & """ />" & vbCrLf
                End If
            End If
        End If
        ' The span's ID is handed to the picker and clear scripts so they can update its text.
        strMsg &= "&#160;<span class=""dateClass jallavikTextSmall"" id=""" & Me.m_spanId & """"
        If Me.m_strSpanAttributes.Length > 0 Then
            strMsg &= " " & Me.m_strSpanAttributes
        End If
        strMsg &= ">"
        ' Only a case-insensitive match with "short" picks the short patterns d and g. Anything
        ' else shows D (long date) or f (long date with short time). Time-only always uses t.
        Dim isShortDateFormat As Boolean = ((LCase(Me.m_RequestInfo.WorkAreaDateFormat)) = "short")
        If (IncludeDate And (Not IncludeTime)) Then
            strFormat = CStr(IIf(isShortDateFormat, "d", "D"))
        Else
            If (IncludeTime And (Not IncludeDate)) Then
                strFormat = "t"
            Else
                strFormat = CStr(IIf(isShortDateFormat, "g", "f"))
            End If
        End If
        ' Same no-date test as above. Here it selects the localized message instead of the
        ' client-formatted value.
        If DateTime.Compare(m_targetDate, DateTime.MinValue) = 0 OrElse DateTime.Compare(m_targetDate, System.DateTime.MinValue) = 0 Then
            strMsg &= Me.m_noDateMessage
        Else
            strMsg &= Me.m_targetDate.ToString(strFormat, Me.m_ClientFormat)
        End If
        strMsg &= "</span>&#160;"
        ' The icon type follows the same date/time choice as the formats, so the clear script
        ' blanks exactly the extended fields that were written.
        If (isEditable = True) Then
            If (IncludeDate And (Not IncludeTime)) Then
                strMsg &= Me.selectorIcon("date")
            Else
                If (IncludeTime And (Not IncludeDate)) Then
                    strMsg &= Me.selectorIcon("time")
                Else
                    strMsg &= Me.selectorIcon("datetime")
                End If
            End If
        End If
        Return strMsg
    End Function

    ''' <summary>
    ''' Pads the year with zeros to four digits, and month and day to two. Inputs already that long
    ''' pass through unchanged.
    ''' </summary>
    Private Function FormatDateISO8601(ByVal year As String, ByVal month As String, ByVal day As String) As String
        Dim y As String = year
        Dim m As String = month
        Dim d As String = day
        While (Len(y) < 4)
            y = "0" & y
        End While
        If (Len(m) < 2) Then
            m = "0" & m
        End If
        If (Len(d) < 2) Then
            d = "0" & d
        End If
        Return (y & "-" & m & "-" & d)
    End Function

    Private Function selectorIcon(ByVal type As String) As String
        Dim strMsg As String = ""
        Dim strPassParent As String = Me.m_formName
        ' A non-numeric form name is quoted for script, with apostrophes escaped. A numeric one is
        ' left bare as an index.
        If Not (IsNumeric(strPassParent)) Then strPassParent = "'" & strPassParent.Replace("'", "\'") & "'"
        Dim strFormname As String = "document.forms[" & strPassParent & "]"
        Dim strOnClick As String
        Dim image As String
        Dim altText As String
        Dim delImage As String
        Dim delText As String

        ' The picker gets the type, the hidden input's current value, the span ID, the form ID,
        ' the element name and the application path. The form is found from the clicked image, not
        ' by name.
        strOnClick = " onclick=""openDTselector('" & type & "', getFormElement(this)." & Me.m_formElement & ".value, '" & Me.m_spanId & "', obtainFormID(getFormElement(this)), '" & Me.m_formElement & "', '" & m_RequestInfo.ApplicationPath & "');"" "
        ' Apostrophes in the no-date message are escaped because it sits inside a single-quoted
        ' script string within a double-quoted attribute.
        Dim strDelOnClick As String = " onclick=""var oForm = getFormElement(this); clearDTvalue(oForm." & Me.m_formElement & ", '" & Me.m_spanId & "', '" & m_noDateMessage.Replace("'", "\'") & "');"
        ' The fields blanked here must match those the renderer wrote for the same type. Type date
        ' skips hour and minute, and type time skips the date parts.
        If Me.m_extendedMeta Then
            If type <> "time" Then
                strDelOnClick &= " oForm." & Me.m_formElement & "_dow.value = '';"
                strDelOnClick &= " oForm." & Me.m_formElement & "_dom.value = '';"
                strDelOnClick &= " oForm." & Me.m_formElement & "_monum.value = '';"
                strDelOnClick &= " oForm." & Me.m_formElement & "_yrnum.value = '';"
            End If
            If type <> "date" Then
                strDelOnClick &= " oForm." & Me.m_formElement & "_hr.value = '';"
                strDelOnClick &= " oForm." & Me.m_formElement & "_mi.value = '';"
            End If
        End If
        strDelOnClick &= """"

        ' Each type maps to an icon pair and two message keys. Anything other than date or time,
        ' including datetime, takes the Case Else branch.
        Select Case (type)
            Case "date"
                image = "images/ui/icons/calendar.png"
                altText = "dtselect: date"
                delImage = "images/ui/icons/calendarDelete.png"
                delText = "dtselect: del date"

                Exit Select
            Case "time"
                image = "images/ui/icons/clock.png"
                altText = "dtselect: time"
                delImage = "images/ui/icons/clockDelete.png"
                delText = "dtselect: del time"
                Exit Select
            Case Else
                image = "images/ui/icons/calendarAdd.png "
                altText = "dtselect: datetime"
                delImage = "images/ui/icons/calendarDelete.png"
                delText = "dtselect: del datetime"
                Exit Select
        End Select

        ' Image paths are appended to ApplicationPath, and each message key is resolved through
        ' GetMessage for both the title and alt text.
        strMsg &= "<img src=""" & Me.m_RequestInfo.ApplicationPath & image & """ title=""" & Me.m_cMsg.GetMessage(altText) & """ align=""absmiddle"" alt=""" & Me.m_cMsg.GetMessage(altText) & """ style=""cursor:pointer;"" " & strOnClick & " />"
        strMsg &= "&#160;<img src=""" & Me.m_RequestInfo.ApplicationPath & delImage & """ title=""" & Me.m_cMsg.GetMessage(delText) & """ align=""absmiddle"" alt=""" & Me.m_cMsg.GetMessage(delText) & """ style=""cursor:pointer;"" " & strDelOnClick & " />"
        Return strMsg
    End Function

    ''' <summary>
    ''' An explicit non-empty ID wins and stops generation for later calls. Otherwise a fresh random
    ''' ID is made on each call while the flag stays set, so repeated renders of an auto-named field
    ''' get different names.
    ''' </summary>
    Private Sub UpdateIDs(ByVal inSpanID As String, ByVal inFormElemID As String)
        If (inSpanID <> "") Then
            Me.m_spanId = inSpanID
            Me.m_bAutoGenSpanID = False
        End If
        If (Me.m_bAutoGenSpanID = True) Then
            Me.m_spanId = RandomId()
        End If
        If (inFormElemID <> "") Then
            Me.m_formElement = inFormElemID
            Me.m_bAutoGenElemName = False
        End If
        If (Me.m_bAutoGenElemName = True) Then
            Me.m_formElement = RandomId()
        End If
    End Sub

    Private Function RandomId() As String
        Dim tmpstr As String

        ' Reseeds from Timer on every call, then scales Rnd into a whole number. Hex converts that
        ' numeric string, giving an ID of "ID" followed by hex digits.
        Randomize(Timer)
        tmpstr = CStr(CLng((Rnd() * 1679616.0F)))
        tmpstr = "ID" & Hex(tmpstr)
        Return tmpstr
    End Function
End Class
