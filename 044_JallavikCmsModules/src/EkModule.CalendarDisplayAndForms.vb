' Extends EkModule with a month-calendar HTML renderer and two form-maintenance calls that pass
' through to Jallavik.Cms.DataIO.EkModuleRW. ecmCalendar loads the month's events and the
' calendar's settings, then builds one HTML string and returns it inside a CalendarDisplay. That
' string holds a row of previous and next month links, an inner grid of day cells laid out
' Sunday-first, and an optional event-type filter form. DeleteFormByID checks for an admin
' permission before deleting, and AddNewForm makes the title unique and copies the form fields
' into a keyed Collection before inserting. Each method uses the shared m_RequestInfo for the
' caller's identity and data access, and passes exceptions to EkException.ThrowException.
Imports Jallavik.Cms.Common

Partial Public Class EkModule


#Region "Get Calendar"

    ''' <summary>
    ''' Builds the whole calendar as HTML for the requested year and month. It returns Nothing when
    ''' GetCalendarById finds no settings for the calendar ID, and in that case no HTML is built.
    ''' </summary>
    Public Function ecmCalendar(ByVal CalendarReqData As Jallavik.Cms.Common.CalendarRequest) As Jallavik.Cms.Common.CalendarDisplay
        Dim ErrorString As String = ""
        ' Despite its name, slots 1 to 7 hold the weekday header labels from Sunday to Saturday,
        ' and slots 0 and 8 are never written.
        Dim month_index(8) As String
        ' Indexed by day of month: daydata fills it, and the cell loop appends arrDayData(n) to
        ' the cell for day n.
        Dim arrDayData(32) As String
        Dim usingAbbrDayNames As Boolean
        Dim UserHavePermissions As Boolean
        Dim returnData As Jallavik.Cms.Common.CalendarDisplay
        Dim currentYear As String
        Dim currentMonth As String
        Dim currentDay As String
        Dim tableHeight As String
        Dim tableWidth As String
        Dim zIdx As Long
        Dim StartDayOfWeek As Integer
        Dim startDate
        Dim endDate
        Dim nextDate
        Dim prevDate
        Dim oPubObj
        Dim AllEventsDataView As Collection

        Try
            usingAbbrDayNames = CalendarReqData.AbbrevDayNames
            ' Each of these lines takes WeekdayName(n) with Sunday counted as day 1, upper-cases
            ' its first letter and appends the rest, so a name returned as "sunday" becomes
            ' "Sunday". The abbreviated forms are used when AbbrevDayNames is set.
            month_index(1) = UCase(Left(WeekdayName(1, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(1, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(1, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            month_index(2) = UCase(Left(WeekdayName(2, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(2, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(2, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            month_index(3) = UCase(Left(WeekdayName(3, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(3, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(3, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            month_index(4) = UCase(Left(WeekdayName(4, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(4, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(4, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            month_index(5) = UCase(Left(WeekdayName(5, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(5, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(5, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            month_index(6) = UCase(Left(WeekdayName(6, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(6, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(6, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            month_index(7) = UCase(Left(WeekdayName(7, usingAbbrDayNames, FirstDayOfWeek.Sunday), 1)) & Right(WeekdayName(7, usingAbbrDayNames, FirstDayOfWeek.Sunday), Len(WeekdayName(7, usingAbbrDayNames, FirstDayOfWeek.Sunday)) - 1)
            Dim eventTypeID As Long
            eventTypeID = CalendarReqData.EventTypeID
            Dim zArrQS() As String
            zArrQS = Split(CalendarReqData.QueryString, "&")
            Dim strParams As String
            strParams = ""
            Dim urlFile As String
            urlFile = CalendarReqData.UrlFile
            ' Keeps the caller's other query parameters for the month links, dropping any part
            ' whose lowercase text contains date=, calendar_id=, ekm= or eky= so the links can
            ' supply their own values. For example "id=5&ekM=3&Lang=en" yields "&id=5&Lang=en".
            ' The test is a substring match, so a part such as "startdate=1" is dropped as well.
            For zIdx = LBound(zArrQS) To UBound(zArrQS)
                If InStr(1, LCase(zArrQS(zIdx)), "date=") = 0 And InStr(1, LCase(zArrQS(zIdx)), "calendar_id=") = 0 And InStr(1, LCase(zArrQS(zIdx)), "ekm=") = 0 And InStr(1, LCase(zArrQS(zIdx)), "eky=") = 0 Then
                    strParams = strParams & "&" & zArrQS(zIdx)
                End If
            Next

            Dim IsPreviewMode As Boolean
            IsPreviewMode = CalendarReqData.PreviewMode
            Dim bIsMember As Boolean
            ' Anonymous callers (CallerId 0) and preview mode both leave UserHavePermissions
            ' False, so no ProduceHref output is added to any day cell.
            If m_RequestInfo.CallerId <> 0 And IsPreviewMode = False Then 'only registered users are allowed to see the calendar

                bIsMember = DoesUserHavePermissions(CalendarReqData.CalendarID, "CalendarID", m_RequestInfo.CallerId)

                If ErrorString.Length > 0 Then
                    Throw New System.Exception(ErrorString)
                Else
                    If bIsMember Then
                        UserHavePermissions = True
                    Else
                        UserHavePermissions = False
                    End If
                End If
            Else
                UserHavePermissions = False
            End If

            Dim iTotAllowedColumns As Integer
            Dim bHasWeekEndColumns As Boolean

            Dim CalendarYearReqData As Integer
            CalendarYearReqData = CalendarReqData.CalendarYear
            Dim CalendarMonthReqData As Integer
            CalendarMonthReqData = CalendarReqData.CalendarMonth
            Dim CurrentDayReqData As Integer
            ' Today is read from the UTC clock, so close to midnight the highlighted day can
            ' differ from the viewer's local date.
            CurrentDayReqData = Day(DateTime.UtcNow)
            currentYear = Year(DateTime.UtcNow)
            currentMonth = Month(DateTime.UtcNow)
            currentDay = Day(DateTime.UtcNow)
            ' Month, year, calendar, event type and the show-event-type flag are passed by key to
            ' GetAllEventsForTheMonthDisplay.
            Dim myCollectionVar As New Collection
            myCollectionVar.Add(CalendarMonthReqData, "Month")
            myCollectionVar.Add(CalendarYearReqData, "Year")
            myCollectionVar.Add(CalendarReqData.CalendarID, "CalendarID")
            myCollectionVar.Add(eventTypeID, "EventTypeID")
            myCollectionVar.Add(CalendarReqData.ShowEventType, "CalShowET")
            AllEventsDataView = GetAllEventsForTheMonthDisplay(myCollectionVar)
            myCollectionVar = Nothing
            Dim DataIO As New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ' The same variable is reused to hold the calendar's settings: TableHeight,
            ' TableWidth, ShowWeekEnd, EventTypes and AvailEvType.
            myCollectionVar = DataIO.GetCalendarById(CalendarReqData.CalendarID, True)
            If myCollectionVar.Count = 0 Then
                Return Nothing
            End If
            tableHeight = myCollectionVar("TableHeight")
            tableWidth = myCollectionVar("TableWidth")
            DataIO = Nothing
            Dim TotalEvents As Boolean
            ' daydata fills arrDayData from the month's events, so this call must come before the
            ' cell loop reads the array.
            TotalEvents = daydata(AllEventsDataView, arrDayData)
            Dim TableWidthStr As String
            ' A width containing "%" is used as is, and ShowWeekEnd is then never read, so
            ' bHasWeekEndColumns stays False (weekend columns are left out) and iTotAllowedColumns
            ' stays 0. Otherwise the per-cell width is multiplied by the column count: "30" with
            ' weekends gives 210, and without them 150.
            If InStr(1, tableWidth, "%") <> 0 Then
                TableWidthStr = tableWidth
            Else
                If myCollectionVar("ShowWeekEnd") Then
                    iTotAllowedColumns = 7
                    bHasWeekEndColumns = True
                    TableWidthStr = CInt(tableWidth) * 7
                Else
                    iTotAllowedColumns = 5
                    bHasWeekEndColumns = False
                    TableWidthStr = CInt(tableWidth) * 5
                End If
            End If
            ' todayDay stays 0 for any other month, and because day numbers start at 1 no cell
            ' gets the today class. currentYear is a String compared with an Integer, which VB
            ' converts.
            Dim todayDay = 0
            If currentYear = CalendarYearReqData And currentMonth = CalendarMonthReqData Then
                'The calendar corresponds for the current month and year so we need to highlight the cell for the current day.
                todayDay = currentDay
            End If
            ' Worked example: for February 2024, startDate is 1 Feb, adding one month and
            ' subtracting one day gives 29 Feb, so endDate is 29. Weekday for a Thursday is 5, so
            ' StartDayOfWeek is 4 leading blank cells (range 0 to 6).
            startDate = DateSerial(CalendarYearReqData, CalendarMonthReqData, 1)
            endDate = Day(DateAdd("d", -1, (DateAdd("m", 1, startDate))))
            StartDayOfWeek = Weekday(startDate, FirstDayOfWeek.Sunday) - 1
            nextDate = DateAdd("m", 1, startDate)
            Dim Y1
            Y1 = Year(CDate(nextDate))
            Dim M1
            M1 = Month(CDate(nextDate))
            ' DateAdd handles the year rollover, so December 2024 gives "ekY=2025&ekM=1" here and
            ' "ekY=2024&ekM=11" for prevDate.
            nextDate = "ekY=" & CStr(Y1) & "&ekM=" & CStr(M1)
            prevDate = DateAdd("m", -1, startDate)
            Dim Y2
            Y2 = Year(CDate(prevDate))
            Dim M2
            M2 = Month(CDate(prevDate))
            prevDate = "ekY=" & CStr(Y2) & "&ekM=" & CStr(M2)

            Dim CalendarText As String
            CalendarText = "<TABLE cellpadding=""0"" cellspacing=""0"" border=""0"" class=""ekcaltableouter"">" & vbCrLf

            '*****************************
            '     Month and Year
            '*****************************
            CalendarText = CalendarText & "<TR class=""ekcalfirstrow"" >" & vbCrLf
            CalendarText = CalendarText & "<TD align=""left"" class=""ekcalnextmonth"" width=""20%"">" & vbCrLf

            'Adds the previous month name
            Dim href As String
            ' The link's & separators are HTML-encoded to &amp; for the attribute, and browsers
            ' decode them back when following the link.
            href = urlFile & "?" & prevDate & "&calendar_id=" & CalendarReqData.CalendarID & strParams
            CalendarText = CalendarText & "&nbsp;<a href=""" & System.Net.WebUtility.HtmlEncode(href) & """>" & MonthName(PrevMonthIndex(CalendarMonthReqData), False) & "</a>"
            CalendarText = CalendarText & "</TD>" & vbCrLf
            CalendarText = CalendarText & "<TD align=""center"" class=""ekcalmonthyear"" width=""60%"">"
            CalendarText = CalendarText & MonthName(CalendarMonthReqData, False) & " " & CalendarYearReqData
            CalendarText = CalendarText & "</TD>" & vbCrLf
            CalendarText = CalendarText & "<TD align=""right"" class=""ekcalnextmonth"" width=""20%"">" & vbCrLf
            href = urlFile & "?" & nextDate & "&calendar_id=" & CalendarReqData.CalendarID & strParams
            'Adds the next month name
            CalendarText = CalendarText & "<a href=""" & System.Net.WebUtility.HtmlEncode(href) & """>" & MonthName(NextMonthIndex(CalendarMonthReqData), False) & "</a>&nbsp;"
            CalendarText = CalendarText & "</TD>" & vbCrLf 'Next month
            CalendarText = CalendarText & "</TR>" & vbCrLf
            '*****************************
            '     Day names
            '*****************************
            CalendarText = CalendarText & "<TR>" & vbCrLf

            'add Columns for month day names and cell with events for each day
            CalendarText = CalendarText & "<TD COLSPAN=""3"">" & vbCrLf
            ' TableWidthStr is either the percentage string or the multiplied pixel total worked
            ' out above.
            CalendarText = CalendarText & "<TABLE  CELLSPACING=""0""" & "  width=""" & TableWidthStr & """ class=""ekcaltableinner"">" & vbCrLf
            CalendarText = CalendarText & "<TR class=""ekcaldayrow"">" & vbCrLf
            'display the header for each day
            Dim idx As Integer
            For idx = 1 To 7
                ' True for all seven headers when weekends are shown; otherwise only idx 2 to 6
                ' (Monday to Friday) pass. The same test is repeated for every cell so that
                ' headers and cells stay aligned.
                If (Not idx = 1 And Not idx = 7 And bHasWeekEndColumns = False) Or bHasWeekEndColumns Then
                    CalendarText = CalendarText & "<TD align=""center"" class=""ekcaldayrow"">" & month_index(idx) & "</TD>" & vbCrLf
                End If
            Next
            CalendarText = CalendarText & "</TR>" & vbCrLf
            'now fill in information
            CalendarText = CalendarText & "<TR>" & vbCrLf
            Dim CalndColumns As Integer
            '---------------------------------
            '1. Fill in the days from the previous month
            '---------------------------------
            For idx = 1 To StartDayOfWeek
                ' Applies the weekend filter to each blank cell's position. Because StartDayOfWeek
                ' is at most 6, idx never reaches 7. For a month starting on Wednesday without
                ' weekends, the Sunday blank is skipped and only the Monday and Tuesday blanks are
                ' emitted.
                If (Not idx = 1 And Not idx = 7 And bHasWeekEndColumns = False) Or bHasWeekEndColumns Then
                    CalendarText = CalendarText & "<TD width=""" & tableWidth & """ height=""" & tableHeight & """> &nbsp; </TD>" & vbCrLf
                End If
            Next
            ' From here CalndColumns tracks the position in the current week row, with 1 for
            ' Sunday and 7 for Saturday.
            CalndColumns = StartDayOfWeek
            '---------------------------------
            '2. Fill in the days from the current month
            '---------------------------------
            For idx = 1 To CInt(endDate)
                ' Incremented before the tests, so it is the position of this day, and weekend
                ' days are counted even when their cells are left out.
                CalndColumns = CalndColumns + 1
                ' The today branch differs only in using the ekcalcelltoday class.
                If idx = todayDay Then
                    If (Not CalndColumns = 1 And Not CalndColumns = 7 And bHasWeekEndColumns = False) Or bHasWeekEndColumns Then
                        CalendarText = CalendarText & "<TD width=""" & tableWidth & """ height=""" & tableHeight & """ align=""left"" valign=""top"" class=""ekcalcelltoday""><span class=""ekday"">" & idx & "</span>"
                        If UserHavePermissions Then
                            CalendarText = CalendarText & ProduceHref(m_RequestInfo.ApplicationPath, CalendarReqData.ImagesPath, CalendarReqData.CalendarID, CalendarReqData.IsWorkspace, CalendarYearReqData, CalendarMonthReqData, idx)
                        End If
                        CalendarText = CalendarText & arrDayData(idx) & "</TD>" & vbCrLf
                    End If
                Else
                    If (Not CalndColumns = 1 And Not CalndColumns = 7 And bHasWeekEndColumns = False) Or bHasWeekEndColumns Then
                        CalendarText = CalendarText & "<TD width=""" & tableWidth & """ height=""" & tableHeight & """" & "align=""left"" valign=""top"" class=""ekcalcell""><span class=""ekday"">" & idx & "</span>"
                        If UserHavePermissions Then
                            CalendarText = CalendarText & ProduceHref(m_RequestInfo.ApplicationPath, CalendarReqData.ImagesPath, CalendarReqData.CalendarID, CalendarReqData.IsWorkspace, CalendarYearReqData, CalendarMonthReqData, idx)
                        End If
                        CalendarText = CalendarText & arrDayData(idx) & "</TD>" & vbCrLf
                    End If
                End If
                ' After the Saturday position the row is closed, a new one is opened and the
                ' counter is reset. For a 30-day month starting on Wednesday, days 4, 11, 18 and
                ' 25 close rows, and day 30 leaves the counter at 5.
                If CalndColumns = 7 Then
                    CalendarText = CalendarText & "</TR>" & vbCrLf
                    CalendarText = CalendarText & "<TR>" & vbCrLf
                    CalndColumns = 0
                End If
            Next
            '---------------------------------
            '3. Fill the last days of next month
            '---------------------------------
            If CalndColumns = 0 Then
                ' A counter of 0 means the last day fell on Saturday and an empty row was just
                ' opened, so that row is closed here.
                CalendarText = CalendarText & "</TR>" & vbCrLf
                CalendarText = CalendarText & "</TABLE>" & vbCrLf
            Else
                ' Pads the last week up to position 7. Continuing the example, positions 6 and 7
                ' are added, and position 7 is skipped when weekends are hidden.
                While CalndColumns < 7
                    CalndColumns = CalndColumns + 1
                    If (Not CalndColumns = 1 And Not CalndColumns = 7 And bHasWeekEndColumns = False) Or bHasWeekEndColumns Then
                        CalendarText = CalendarText & "<TD width=""" & tableWidth & """ height=""" & tableHeight & """> &nbsp; </TD>" & vbCrLf
                    End If
                End While
                ' After closing the padded row, one more empty row is added before the inner table
                ' ends.
                CalendarText = CalendarText & "</TR>" & vbCrLf
                CalendarText = CalendarText & "<TR>" & vbCrLf
                CalendarText = CalendarText & "</TR>" & vbCrLf
                CalendarText = CalendarText & "</TABLE>" & vbCrLf
            End If
            CalendarText = CalendarText & "</TD>" & vbCrLf
            CalendarText = CalendarText & "</TR>" & vbCrLf

            '*****************************
            '       Event Type Filter
            '*****************************
            If (Not (myCollectionVar("EventTypes") Is Nothing) And myCollectionVar("AvailEvType")) Then
                ' Shown only when the settings contain an EventTypes list and AvailEvType is true.
                ' The colspan comes from iTotAllowedColumns, which is 0 when the width was a
                ' percentage.
                CalendarText = CalendarText & "<TR class=""ekcalEvTSelect""><TD colspan =""" & iTotAllowedColumns & """ align=""center""  class=""ekcalEvTSelect"">" & vbCrLf
                Dim strDelim As String
                ' Chooses "&" when UrlFile already carries a query string, so the action URL keeps
                ' a single "?".
                If InStr(1, CalendarReqData.UrlFile, "?") > 0 Then
                    strDelim = "&"
                Else
                    strDelim = "?"
                End If
                ' Posts back to the same calendar, month and year, so changing the filter reloads
                ' the current view with the selection sent as frm_EventTypeID.
                CalendarText = CalendarText & "<FORM NAME=""FilterForm"" METHOD=""POST"" ACTION=""" & System.Net.WebUtility.HtmlEncode(CalendarReqData.UrlFile & strDelim & "calendar_id=" & CalendarReqData.CalendarID & "&ekM=" & CalendarReqData.CalendarMonth & "&ekY=" & CalendarReqData.CalendarYear) & """ > "
                CalendarText = CalendarText & "Filter By Event Type:&nbsp;<SELECT NAME=""frm_EventTypeID"" onchange=""this.form.submit();"">"
                CalendarText = CalendarText & "<OPTION VALUE=""0"">All Event Types</OPTION>"
                Dim objecCol As Collection
                ' Each element of EventTypes is read as a Collection with EventTypeID and
                ' EventTypeName. The entry that matches the requested eventTypeID is preselected,
                ' and value 0 stands for all types.
                For Each objecCol In myCollectionVar("EventTypes")
                    CalendarText = CalendarText & "<OPTION VALUE=""" & objecCol("EventTypeID") & """"
                    If objecCol("EventTypeID") = eventTypeID Then
                        CalendarText = CalendarText & " SELECTED"
                    End If
                    CalendarText = CalendarText & ">" & System.Net.WebUtility.HtmlEncode(Convert.ToString(objecCol("EventTypeName"))) & "</option>" & Chr(10)
                Next
                CalendarText = CalendarText & "</SELECT></FORM>&nbsp;&nbsp;</TD></TR>"
            End If
            CalendarText = CalendarText & "</TABLE>" & vbCrLf
            Dim Details As New CalendarDisplay
            Details.CalendarHtml = CalendarText
            returnData = Details
        Catch ex As Exception
            ' Any failure is handed to EkException.ThrowException, and Return Nothing takes effect
            ' only if that call returns.
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            ' Clears the local references whatever the outcome, and returnData is returned
            ' afterwards.
            startDate = Nothing
            nextDate = Nothing
            prevDate = Nothing
            endDate = Nothing
            oPubObj = Nothing
            AllEventsDataView = Nothing
        End Try
        Return returnData
    End Function
    ''' <summary>
    ''' Deletes the form with the given ID through EkModuleRW and returns its Boolean result boxed
    ''' as Object.
    ''' </summary>
    Public Function DeleteFormByID(ByVal CalID) As Object
        Dim RetVal As Object
        Dim bReturn As Boolean
        Dim calledBy As Long = m_RequestInfo.CallerId
        Dim moduleDataRW As Jallavik.Cms.DataIO.EkModuleRW

        Try
            ' Permission is checked as "IsAdmin" with ID 0, so only admins may delete. Otherwise
            ' the exception raised here goes to the Catch block, which sets RetVal False and
            ' passes the error on.
            If (Not DoesUserHavePermissions(0, "IsAdmin", m_RequestInfo.CallerId)) Then
                Throw New System.Exception("The current user does not have permissions for this request")
            End If
            moduleDataRW = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ' The deletion is limited to the request's content language.
            bReturn = moduleDataRW.DeleteFormByID(CalID, m_RequestInfo.ContentLanguage)
            RetVal = bReturn
        Catch ex As Exception
            ' RetVal is set before the handler runs, so False is what gets returned if
            ' ThrowException comes back.
            RetVal = False
            EkException.ThrowException(ex)
        Finally
            moduleDataRW = Nothing
        End Try
        Return RetVal

    End Function


    ''' <summary>
    ''' Inserts a new form from values read by string key from formObj, and returns the Boolean
    ''' result of the insert rather than a new identifier.
    ''' </summary>
    Public Function AddNewForm(ByVal formObj As Object
                              ) As Object
        Dim id As Object
        Dim bReturn As Boolean
        Dim colResult As Collection
        Dim refContent As Jallavik.Cms.Content.EkContent
        Dim colValues As Collection
        Dim PerformAdd As Jallavik.Cms.DataIO.EkModuleRW
        Try
            PerformAdd = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            refContent = New Jallavik.Cms.Content.EkContent(m_RequestInfo)

            ' pMakeFormTitleUnique gets the folder, 0 and the requested title, and the title it
            ' returns replaces the requested one.
            Dim NewTitle As String = pMakeFormTitleUnique(formObj("FolderID"), 0, formObj("FormTitle"))

            colValues = Nothing
            ' The keys below are the names under which each value reaches EkModuleRW.AddNewForm;
            ' the source and target key names match, except that FormTitle carries the adjusted
            ' title.
            colValues = New Collection()
            colValues.Add(NewTitle, "FormTitle")
            colValues.Add(formObj("FormDescription"), "FormDescription")
            colValues.Add(formObj("FormOutput"), "FormOutput")
            colValues.Add(formObj("Autofill"), "Autofill")
            colValues.Add(formObj("MailTo"), "MailTo")
            colValues.Add(formObj("MailCc"), "MailCc")
            colValues.Add(formObj("MailFrom"), "MailFrom")
            colValues.Add(formObj("MailSubject"), "MailSubject")
            colValues.Add(formObj("MailPreamble"), "MailPreamble")

            colValues.Add(formObj("ContentID"), "ContentID")

            colValues.Add(formObj("SendXmlPacket"), "SendXmlPacket")

            bReturn = PerformAdd.AddNewForm(colValues)

            ' id holds the success flag, so callers receive True or False.
            id = bReturn
        Catch ex As Exception
            ' Set to False before the handler runs, so that value is returned if ThrowException
            ' comes back.
            id = False
            EkException.ThrowException(ex)
        Finally
            colResult = Nothing
            colValues = Nothing
            PerformAdd = Nothing
        End Try

        Return id
    End Function

#End Region


End Class
