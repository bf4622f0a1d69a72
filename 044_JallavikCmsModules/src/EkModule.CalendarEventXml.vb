' Builds the XML that describes one calendar over an inclusive date range and returns it as a
' single string. It first collects the events keyed by day from generate_calendarEventCol and the
' calendar's settings from EkModuleRW, using defaults when no settings come back. It then writes
' the settings, date and localisation metadata, followed by a nested tree of years, months, weeks
' and days, with each day's event XML inside. Two sets of formats are used throughout: the content
' language's culture for display text, and the thread's current culture for the server forms of
' dates. Any exception makes it return an empty string instead of partial XML.
Imports System.Xml
Imports System.Text
Imports System.Xml.Serialization
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Extensions.JsonExtensions
Imports Jallavik.Cms
Imports System.Globalization

Partial Public Class EkModule
#Region "Private Members"
#End Region

#Region "Calendar"

    ''' <summary>
    ''' highlightEventID and highlightEventTypeID are written out unchanged. hsDateTime is parsed
    ''' into the highlight time. The default is a time-only string, which Convert.ToDateTime places
    ''' on today's date.
    ''' </summary>
    Private Function generate_calendarEventXML(ByVal calendarID As Long, ByVal startDate As DateTime, ByVal endDate As DateTime, _
                                               Optional ByVal highlightEventID As Long = 0, Optional ByVal highlightEventTypeID As Integer = 0, Optional ByVal hsDateTime As String = "12:00:00 AM") As String
        Dim iRetVal As String
        ' Indexed by each day's short date string. Each entry carries a "hasEvents" flag and an
        ' "Events" collection whose items hold ready-made "EventXML".
        Dim m_refCollEvents As Collection
        Dim Content As StringBuilder ' We build the XML with this super-efficient collection of strings
        Dim collCalendarInfo As Collection
        Dim collEvent As Collection
        Dim collEventType As Collection
        Dim highlightDate As DateTime
        Dim calDayMonth As String
        Dim calDayMonthNumber As String
        Dim calDayYear As String
        Dim calMonth As String
        Dim calYear As String
        Dim d As DateTime
        Dim calDayOfYear As String
        Dim calWeekday As String
        Dim calDayWeekday As String
        Dim calQuarterOfYear As String
        ' Despite its name, this holds the week-of-month number written on each calendarweek
        ' element. A value of 0 means no week has been opened yet in the current month.
        Dim weekDay As Integer
        Dim totaldays As Integer
        Dim month_week As Integer
        Dim calWeekOfYear As String
        Dim foundevents As Boolean

        Dim loopDate As DateTime
        Dim iLoop As Integer


        Try
            ' Parsed with the current culture. A string that cannot be parsed throws, and the
            ' outer Catch then returns an empty string.
            highlightDate = Convert.ToDateTime(hsDateTime)
            Content = New StringBuilder

            m_refCollEvents = New Collection

            collEvent = New Collection
            collCalendarInfo = New Collection

            foundevents = False


            Dim m_refModuleRW As New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)

            ' Load the events
            ' ===============
            m_refCollEvents = generate_calendarEventCol(calendarID, startDate, endDate)


            ' Load the calendar table records
            ' ===============================
            collCalendarInfo = m_refModuleRW.GetCalendarById(calendarID, True)

            ' With no stored calendar, this fills in every key that is read further down. That
            ' lets the rest of the method run unchanged for an unknown calendar id. EventTypes is
            ' left as Nothing, so no eventtype elements are written.
            If collCalendarInfo.Count < 1 Then

                collCalendarInfo = New Collection
                collCalendarInfo.Add(0, "CalendarID")
                collCalendarInfo.Add(" ", "CalendarTitle")
                collCalendarInfo.Add(" ", "CalendarDescription")
                collCalendarInfo.Add(1, "ShowWeekEnd")
                collCalendarInfo.Add(0, "RootFolderID")
                collCalendarInfo.Add("0", "TableHeight")
                collCalendarInfo.Add("0", "TableWidth")
                collCalendarInfo.Add(" ", "LocationLabel")
                collCalendarInfo.Add(" ", "StartLabel")
                collCalendarInfo.Add(" ", "EndLabel")
                collCalendarInfo.Add(0, "ForwardOnly")
                collCalendarInfo.Add(0, "AvailEvType")
                collCalendarInfo.Add(0, "ReqEvType")
                collCalendarInfo.Add(" ", "EventTypeLabel")
                collCalendarInfo.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")
                collCalendarInfo.Add(Nothing, "EventTypes")
                collCalendarInfo.Add(" ", "EvTypeInstruct")
                collCalendarInfo.Add(" ", "EvTypeShowAll")
            End If

            Dim cultureInfo As CultureInfo
            Try
                ' The content language must name a culture .NET knows. Otherwise the constructor
                ' throws and the fixed culture id in the Catch is used instead.
                cultureInfo = New CultureInfo(m_RequestInfo.ContentLanguage, False)
            Catch ex As Exception
                ' the requested content language does not have a supported .NET CultureInfo, so substitute default
                cultureInfo = New CultureInfo(1033, False)
            End Try

            Content.Append("<ektroncalendar id=""" & collCalendarInfo("CalendarID") & """ langid=""" & collCalendarInfo("ContentLanguage") & """ xml:lang=""" & cultureInfo.Name & """>" & vbCrLf)

            ' DTF1 gives the display formats of the content language. DTF2 gives the formats of
            ' the thread's current culture. Every element whose name contains "server" uses DTF2,
            ' so those dates match what the server parses when they are sent back.
            Dim DTF1 As DateTimeFormatInfo = New DateTimeFormatInfo
            Dim DTF2 As DateTimeFormatInfo = New DateTimeFormatInfo
            DTF2 = DateTimeFormatInfo.CurrentInfo
            DTF1 = cultureInfo.DateTimeFormat

            Content.Append(CurrentRequestInfoXML())
            Content.Append("	<localshortdateformat>" & DTF1.ShortDatePattern & "</localshortdateformat>" & vbCrLf)
            Content.Append("	<locallongdateformat>" & DTF1.LongDatePattern & "</locallongdateformat>" & vbCrLf)
            Content.Append("	<servershortdateformat>" & DTF2.ShortDatePattern & "</servershortdateformat>" & vbCrLf)
            Content.Append("	<!-- Note: servershortdateformat is how the server that created this XML accepts dates." & vbCrLf)
            Content.Append("	localshortdateformat is the display format for this calendar. -->" & vbCrLf)

            Content.Append("	<calendartitle>" & escapeXML(collCalendarInfo("CalendarTitle")) & "</calendartitle>" & vbCrLf)
            Content.Append("	<calendardescription>" & escapeXML(collCalendarInfo("CalendarDescription")) & "</calendardescription>" & vbCrLf)
            ' ShowWeekEnd and RootFolderID go through escapeXML. TableHeight, TableWidth,
            ' ForwardOnly, AvailEvType and ReqEvType are written raw.
            Content.Append("	<showweekend>" & escapeXML(collCalendarInfo("ShowWeekEnd")) & "</showweekend>" & vbCrLf)
            Content.Append("	<rootfolderid>" & escapeXML(collCalendarInfo("RootFolderID")) & "</rootfolderid>" & vbCrLf)
            Content.Append("	<tableheight>" & collCalendarInfo("TableHeight") & "</tableheight>" & vbCrLf)
            Content.Append("	<tablewidth>" & collCalendarInfo("TableWidth") & "</tablewidth>" & vbCrLf)
            Content.Append("	<locationlabel>" & escapeXML(collCalendarInfo("LocationLabel")) & "</locationlabel>" & vbCrLf)
            Content.Append("	<startlabel>" & escapeXML(collCalendarInfo("StartLabel")) & "</startlabel>" & vbCrLf)
            Content.Append("	<endlabel>" & escapeXML(collCalendarInfo("EndLabel")) & "</endlabel>" & vbCrLf)
            Content.Append("	<forwardonly>" & collCalendarInfo("ForwardOnly") & "</forwardonly>" & vbCrLf)
            Content.Append("	<availevtype>" & collCalendarInfo("AvailEvType") & "</availevtype>" & vbCrLf)
            Content.Append("	<reqevtype>" & collCalendarInfo("ReqEvType") & "</reqevtype>" & vbCrLf)
            Content.Append("	<evtypeinstructions>" & escapeXML(collCalendarInfo("EvTypeInstruct")) & "</evtypeinstructions>" & vbCrLf)
            ' Keys of a Visual Basic Collection are matched without regard to case, so
            ' "EvTypeShowall" finds the "EvTypeShowAll" entry.
            Content.Append("	<evtypeshowalllabel>" & escapeXML(collCalendarInfo("EvTypeShowall")) & "</evtypeshowalllabel>" & vbCrLf)
            Content.Append("	<eventtypelabel>" & escapeXML(collCalendarInfo("EventTypeLabel")) & "</eventtypelabel>" & vbCrLf)
            Content.Append("	<eventtypes display=""" & collCalendarInfo("AvailEvType") & """>" & vbCrLf)
            If Not collCalendarInfo("EventTypes") Is Nothing Then
                ' Each item is itself a keyed collection that supplies EventTypeID and
                ' eventtypename.
                For Each collEventType In collCalendarInfo("EventTypes")
                    Content.Append("		<eventtype id=""" & collEventType("EventTypeID") & """><evtext>" & escapeXML(collEventType("eventtypename")) & "</evtext></eventtype>" & vbCrLf)
                Next
            End If
            Content.Append("	</eventtypes>" & vbCrLf)
            ' The previous date is the day before the range and the next date is the day after it.
            ' For example, a range from 1 March to 31 March gives the last day of February and 1
            ' April. Each is written in short display, long display and server short forms.
            Content.Append("	<calpreviousdate>" & DateAdd(DateInterval.Day, -1, startDate).ToString("d", DTF1) & "</calpreviousdate>" & vbCrLf)
            Content.Append("	<calpreviousdatelong>" & DateAdd(DateInterval.Day, -1, startDate).ToString("D", DTF1) & "</calpreviousdatelong>" & vbCrLf)
            Content.Append("	<calpreviousdateserver>" & DateAdd(DateInterval.Day, -1, startDate).ToString("d", DTF2) & "</calpreviousdateserver>" & vbCrLf)
            Content.Append("	<calstartdate>" & startDate.ToString("d", DTF1) & "</calstartdate>" & vbCrLf)
            Content.Append("	<calstartdatemonth>" & startDate.ToString("y", DTF1) & "</calstartdatemonth>" & vbCrLf)
            Content.Append("	<calstartdatelong>" & startDate.ToString("D", DTF1) & "</calstartdatelong>" & vbCrLf)
            Content.Append("	<calstartdateserver>" & startDate.ToString("d", DTF2) & "</calstartdateserver>" & vbCrLf)
            Content.Append("	<calenddate>" & endDate.ToString("d", DTF1) & "</calenddate>" & vbCrLf)
            Content.Append("	<calenddatemonth>" & endDate.ToString("y", DTF1) & "</calenddatemonth>" & vbCrLf)
            Content.Append("	<calenddatelong>" & endDate.ToString("D", DTF1) & "</calenddatelong>" & vbCrLf)
            Content.Append("	<calenddateserver>" & endDate.ToString("d", DTF2) & "</calenddateserver>" & vbCrLf)
            Content.Append("	<calnextdate>" & DateAdd(DateInterval.Day, 1, endDate).ToString("d", DTF1) & "</calnextdate>" & vbCrLf)
            Content.Append("	<calnextdatelong>" & DateAdd(DateInterval.Day, 1, endDate).ToString("D", DTF1) & "</calnextdatelong>" & vbCrLf)
            Content.Append("	<calnextdateserver>" & DateAdd(DateInterval.Day, 1, endDate).ToString("d", DTF2) & "</calnextdateserver>" & vbCrLf)

            ' The creation date comes from UtcNow. The past-day test in the day loop uses the
            ' server's local date instead.
            Content.Append("	<caldatacreationdateserver month=""" & DateTime.UtcNow.Month & """ day=""" & DateTime.UtcNow.Day & """ year=""" & DateTime.UtcNow.Year & """>" & DateTime.UtcNow.ToString("d", DTF2) & "</caldatacreationdateserver>" & vbCrLf)
            Content.Append("	<caldatacreationdate>" & DateTime.UtcNow.ToString("d", DTF1) & "</caldatacreationdate>" & vbCrLf)
            Content.Append("	<ekteventhighlight>" & highlightEventID & "</ekteventhighlight>" & vbCrLf)
            Content.Append("	<ekeventtypehighlight>" & highlightEventTypeID & "</ekeventtypehighlight>" & vbCrLf)
            Content.Append("	<ekttimehighlight year=""" & highlightDate.Year & """ month=""" & highlightDate.Month & """ day=""" & highlightDate.Day & """ hour=""" & highlightDate.Hour & """ minute=""" & highlightDate.Minute & """ second=""" & highlightDate.Second & """>" & highlightDate.ToString("g", DTF1) & "</ekttimehighlight>")
            Content.Append("	<ekttimehighlightserver year=""" & highlightDate.Year & """ month=""" & highlightDate.Month & """ day=""" & highlightDate.Day & """ hour=""" & highlightDate.Hour & """ minute=""" & highlightDate.Minute & """ second=""" & highlightDate.Second & """>" & highlightDate.ToString("g", DTF2) & "</ekttimehighlightserver>")
            Content.Append("	<dateseperator>" & DTF1.DateSeparator & "</dateseperator>")
            Content.Append("	<serverdateseperator>" & DTF2.DateSeparator & "</serverdateseperator>")

            ' Write out the names of the days of the week
            ' ===========================================
            Content.Append("	<weekmeta firstdayofweek=""" & DTF1.FirstDayOfWeek.GetHashCode & """>" & vbCrLf)
            ' GetHashCode of a DayOfWeek value is its number, with Sunday as 0. The loop starts at
            ' the culture's first day and runs for seven days, wrapping with Mod 7. With Monday
            ' first, iLoop runs from 1 to 7 and downum comes out as 1 through 6 and then 0.
            For iLoop = DTF1.FirstDayOfWeek.GetHashCode To DTF1.FirstDayOfWeek.GetHashCode + 6
                Content.Append("		<dowmeta downum=""" & Convert.ToString((iLoop + 7) Mod 7) & """>" & vbCrLf)
                Content.Append("			<dowtext>" & DTF1.GetDayName(CType(((iLoop + 7) Mod 7), System.DayOfWeek)) & "</dowtext>" & vbCrLf)
                Content.Append("			<dowabbrev>" & DTF1.GetAbbreviatedDayName(CType(((iLoop + 7) Mod 7), System.DayOfWeek)) & "</dowabbrev>" & vbCrLf)
                Content.Append("		</dowmeta>" & vbCrLf)
            Next
            Content.Append("	</weekmeta>" & vbCrLf)

            ' Write out the names of the months
            ' =================================
            Content.Append("	<monthmeta>" & vbCrLf)
            ' MonthNames can hold a thirteenth entry, so only indexes 0 to 11 are read. monum is
            ' written starting at 1.
            For iLoop = 0 To 11
                Content.Append("		<mometa monum=""" & iLoop + 1 & """><motext>" & DTF1.MonthNames(iLoop) & "</motext><moabbrev>" & DTF1.AbbreviatedMonthNames(iLoop) & "</moabbrev></mometa>" & vbCrLf)
            Next
            Content.Append("	</monthmeta>" & vbCrLf)

            ' Write out the names of the time fields
            ' =================================
            Content.Append("	<timemeta>" & vbCrLf)
            For iLoop = 0 To 23
                ' TimeSerial gives a value with only the hour set. Just its time part is
                ' formatted, in the short and long time patterns of the display culture.
                d = TimeSerial(iLoop, 0, 0)
                Content.Append("		<hourmeta hournum=""" & iLoop & """><short>" & d.ToString("t", DTF1) & "</short><long>" & d.ToString("T", DTF1) & "</long></hourmeta>" & vbCrLf)
            Next
            Content.Append("		<amdesignator>" & DTF1.AMDesignator & "</amdesignator>")
            Content.Append("		<pmdesignator>" & DTF1.PMDesignator & "</pmdesignator>")
            Content.Append("		<serveramdesignator>" & DTF2.AMDesignator & "</serveramdesignator>")
            Content.Append("		<serverpmdesignator>" & DTF2.PMDesignator & "</serverpmdesignator>")
            Content.Append("		<timeseperator>" & DTF1.TimeSeparator & "</timeseperator>")
            Content.Append("		<servertimeseperator>" & DTF2.TimeSeparator & "</servertimeseperator>")
            Content.Append("	</timemeta>" & vbCrLf)

            d = Nothing

            ' These hold the year and month of the previous day for the loop's change checks. They
            ' start at startDate, so no closing tags are written before the first day.
            calYear = DatePart("yyyy", startDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            calMonth = DatePart("m", startDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            calWeekday = DatePart("w", startDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            calQuarterOfYear = DatePart(DateInterval.Quarter, startDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            Content.Append("	<calendaryear year=""" & calYear & """>" & vbCrLf)
            Content.Append("		<calendarmonth month_number=""" & calMonth & """ quarterofyear=""" & calQuarterOfYear & """>" & vbCrLf)

            ' The value from determineWeekOfMonth is only used when the range begins partway
            ' through a week.
            weekDay = determineWeekOfMonth(startDate)
            ' DatePart counts weekdays from 1 with Sunday first, so subtracting 1 gives the
            ' DayOfWeek numbering. If startDate is not the culture's first weekday, a partial week
            ' is opened here. If it is, weekDay is set to 0 and the loop opens week 1 on the first
            ' day.
            If (DatePart(DateInterval.Weekday, startDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - 1) <> DTF1.FirstDayOfWeek.GetHashCode Then

                Content.Append("			<calendarweek weekofyear=""" & DatePart("ww", startDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & """ weekofmonth=""" & weekDay & """>" & vbCrLf)
            Else
                weekDay = 0
            End If

            loopDate = startDate
            ' The day count includes both ends. For example, 1 March to 31 March gives a
            ' difference of 30, plus 1, so 31 days.
            totaldays = DateDiff(DateInterval.Day, startDate, endDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

            For month_week = 1 To totaldays

                calDayOfYear = DatePart(DateInterval.DayOfYear, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                calDayMonth = DatePart(DateInterval.Day, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                calDayMonthNumber = DatePart(DateInterval.Month, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                calDayYear = DatePart(DateInterval.Year, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                ' This is the 0-based weekday, with Sunday as 0. It is compared against the number
                ' of the culture's first weekday.
                calDayWeekday = DatePart(DateInterval.Weekday, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - 1
                calQuarterOfYear = DatePart(DateInterval.Quarter, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                ' With FirstWeekOfYear.Jan1, week 1 is the week that contains 1 January, counting
                ' weeks from Sunday.
                calWeekOfYear = DatePart(DateInterval.WeekOfYear, loopDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                ' A change of year closes the open week, month and year before opening the new
                ' year. A change of year between consecutive days is always also a change of
                ' month, so the month branch below opens the new month.
                If calYear <> calDayYear Then
                    Content.Append("			</calendarweek>" & vbCrLf)
                    Content.Append("		</calendarmonth>" & vbCrLf)
                    Content.Append("	</calendaryear>" & vbCrLf)
                    Content.Append("	<calendaryear year=""" & calDayYear & """>" & vbCrLf)
                End If

                ' calYear still holds the previous day's year at this point. When the year has
                ' changed, the week and month were already closed above, and this test keeps them
                ' from being closed twice.
                If calMonth <> calDayMonthNumber Then
                    If calYear = calDayYear Then
                        Content.Append("			</calendarweek>" & vbCrLf)
                        Content.Append("		</calendarmonth>" & vbCrLf)
                    End If
                    Content.Append("		<calendarmonth month_number=""" & calDayMonthNumber & """ quarterofyear=""" & calQuarterOfYear & """>" & vbCrLf)
                    ' A month that begins partway through a week opens week 1 here. A month that
                    ' begins on the first weekday keeps 0 here, and the block below then opens
                    ' week 1.
                    weekDay = If(calDayWeekday <> DTF1.FirstDayOfWeek.GetHashCode, 1, 0)
                    If (calDayWeekday <> DTF1.FirstDayOfWeek.GetHashCode) Then
                        Content.Append("			<calendarweek weekofyear=""" & calWeekOfYear & """ weekofmonth=""" & weekDay & """>" & vbCrLf)
                    End If
                End If

                ' On the first weekday, the open week is closed only if the month did not just
                ' change and a week is counted as open. Then the counter is increased and a new
                ' week is opened. For example, with Sunday first and a month beginning on a
                ' Wednesday, week 1 runs from Wednesday to Saturday and week 2 opens on Sunday.
                If calDayWeekday = DTF1.FirstDayOfWeek.GetHashCode Then
                    If calMonth = calDayMonthNumber And weekDay <> 0 Then
                        Content.Append("			</calendarweek>" & vbCrLf)
                    End If
                    weekDay = weekDay + 1
                    Content.Append("			<calendarweek weekofyear=""" & calWeekOfYear & """ weekofmonth=""" & weekDay & """>" & vbCrLf)
                End If

                ' Only the long date is URL-encoded. The server date and display short date are
                ' written as formatted.
                Content.Append("				<calendarday dayofyear=""" & calDayOfYear & """ dayofmonth=""" & calDayMonth & """ weekday_number=""" & calDayWeekday & """ servershortdate=""" & loopDate.ToString("d", DTF2) & """ shortdate=""" & loopDate.ToString("d", DTF1) & """ longdate=""" & EkFunctions.UrlEncode(loopDate.ToString("D", DTF1)) & """>" & vbCrLf)


                ' And binds tighter than Or, so events are written when the day is not a past
                ' day of a forward-only calendar, or when a signed-in user (both ids above
                ' zero) is not in preview. Neither And nor Or short-circuits, so ForwardOnly
                ' is always passed to CBool and must convert to a Boolean. Past days are
                ' judged against the server's local date.
                If Not (loopDate < DateTime.Now.Date And CBool(collCalendarInfo("ForwardOnly"))) Or m_RequestInfo.UserId > 0 And m_RequestInfo.UniqueId > 0 And Not m_RequestInfo.PreviewMode Then
                    ' The lookup key is the server-culture short date of the day, so it must match
                    ' the keys that generate_calendarEventCol built. A day with no entry makes the
                    ' Collection indexer throw, and the outer Catch then empties the whole result.
                    If m_refCollEvents(FormatDateTime(loopDate, DateFormat.ShortDate))("hasEvents") Then
                        For Each collEvent In m_refCollEvents(FormatDateTime(loopDate, DateFormat.ShortDate))("Events")
                            Content.Append(collEvent("EventXML"))
                        Next
                    End If
                End If

                Content.Append("				</calendarday>" & vbCrLf)
                ' The current day becomes the previous day for the next pass of the change checks.
                calYear = calDayYear
                calMonth = calDayMonthNumber
                calWeekday = calDayWeekday
                loopDate = DateAdd(DateInterval.Day, 1, loopDate)
            Next
            ' If at least one day was written, a week is always open at this point, because the
            ' first day either followed the partial week opened before the loop or opened a week
            ' itself.
            Content.Append("			</calendarweek>" & vbCrLf)
            Content.Append("		</calendarmonth>" & vbCrLf)
            Content.Append("	</calendaryear>" & vbCrLf)
            Content.Append("</ektroncalendar>" & vbCrLf)

            iRetVal = Content.ToString

        Catch ex As Exception
            ' Callers get an empty string, not an exception, for any failure along the way.
            iRetVal = ""
        End Try
        Return iRetVal
    End Function

#End Region
End Class
