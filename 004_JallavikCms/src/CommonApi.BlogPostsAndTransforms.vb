' Renders blog widgets as HTML strings (a month calendar whose days link to post dates, and a
' recent-posts list), adds and deletes blog comments, and provides helpers for popup script, date
' text, XSLT transforms, a toolbar object, an extension dropdown and xpath extraction. The public
' recent-posts overloads load a BlogData through LoadBlog and pass it to the rendering overload,
' while GetBlogCalendar expects a BlogData whose PostDates are already filled. The XSLTransform
' overloads all funnel into one method that adds any missing stylesheet parameters before calling
' EkXml.XSLTransform, and GetXPaths chains two transforms itself. Most methods route caught
' exceptions through EkException.ThrowException and return Nothing, False or an empty string if
' that call returns.
Imports System.Web
Imports Jallavik.Cms.Common

Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider

#Region "Blog"

    ''' <summary>
    ''' Builds a nested table: a header row with previous, current and next month cells, a row of
    ''' day names, then week rows of seven cells. Every link repeats URLpath, a month or day query
    ''' and the blog id under a parameter name from CustomParams ("dynamicparameter", default
    ''' "blogid"), followed by ExternalQuerystringValues.
    ''' </summary>
    Protected Function GetBlogCalendar(ByVal _Blog As BlogData, ByVal BlogID As Int64, ByVal URLpath As String, ByVal blogdate As DateTime, ByVal calmonth As Integer, ByVal calyear As Integer, ByRef CustomParams As Hashtable) As String
        Dim sResult As New System.Text.StringBuilder
        Dim ResultValue As String
        Dim bHasContent As Boolean
        Dim CalendarDate As Date
        Dim CurrentDay As Integer
        Dim MonthDays As Integer
        Dim FirstWeekDay As Integer
        Dim iDayIndex As Integer
        ' The value is appended verbatim inside every href attribute, so the quote, apostrophe and
        ' angle-bracket characters that could end the attribute or start a tag are entity-encoded;
        ' ampersands are left as given.
        Dim ExternalQuerystringValues As String = GetCustomValue("ExternalQuerystringValues", "", CustomParams)
        If ExternalQuerystringValues IsNot Nothing Then
            ExternalQuerystringValues = ExternalQuerystringValues.Replace("""", "&quot;").Replace("'", "&#39;").Replace("<", "&lt;").Replace(">", "&gt;")
        End If
        Try
            Dim ci As System.Globalization.CultureInfo
            Dim myDateTimeFormat As New System.Globalization.DateTimeFormatInfo
            Dim defaultDateTimeFormatInfo As New System.Globalization.DateTimeFormatInfo
            Dim SystemDefault As System.Globalization.DateTimeFormatInfo = System.Globalization.DateTimeFormatInfo.CurrentInfo
            ' Month and day names come from the ContentLanguage culture; if that culture cannot be
            ' constructed, the fixed fallback identifier below is used. Passing False means the
            ' culture's stock formats are used, not the machine user's overrides.
            Try
                ci = New System.Globalization.CultureInfo(ContentLanguage, False)
            Catch ex As Exception
                ci = New System.Globalization.CultureInfo(1033, False)
            End Try
            myDateTimeFormat = ci.DateTimeFormat
            CalendarDate = blogdate
            ' bHasContent is True only when a blog with at least one post date exists; it guards
            ' the per-day check further down so that _Blog is never dereferenced when it is
            ' Nothing.
            If Not _Blog Is Nothing Then
                If (_Blog.PostDates.Count > 0) Then
                    bHasContent = True
                End If
            End If
            MonthDays = GetDaysInMonth(Month(CalendarDate), Year(CalendarDate))
            ' The grid treats FirstWeekDay as a 1-based column with 1 as the Sunday column,
            ' matching the fixed Sunday-to-Saturday header order below.
            FirstWeekDay = GetWeekdayMonthStartsOn(CalendarDate)

            sResult.Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & "<div class=""blogCalendar"">").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & "<table title=""Calendar"" class=""calendarTable"">").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<tr class=""monthRow"">").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td colspan=""7"">").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<table>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""prevMonth"">")
            ' VB's And binds tighter than Or, so this reads (same year And earlier month) Or
            ' earlier year, tested against the last PostDates entry. For a March 2024 calendar, a
            ' last entry in January 2024 gives a link; a last entry in March 2024 gives plain
            ' arrows.
            If Not _Blog Is Nothing AndAlso _Blog.PostDates.Count > 0 AndAlso (_Blog.PostDates(_Blog.PostDates.Count - 1).Year = CalendarDate.Date.Year And _Blog.PostDates(_Blog.PostDates.Count - 1).Month < CalendarDate.Date.Month Or _Blog.PostDates(_Blog.PostDates.Count - 1).Year < CalendarDate.Date.Year) Then
                sResult.Append("<a href=""").Append(URLpath).Append("?").Append(SubtractOneMonth(CalendarDate, CustomParams)).Append("&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & ExternalQuerystringValues & """ title=""Go to the previous month"">&lt;&lt;</a>")
            Else
                sResult.Append("&lt;&lt;")
            End If
            sResult.Append("</td>").Append(System.Environment.NewLine)
            ' MonthNames is zero-based, hence Month - 1. The culture's month name and the year
            ' form both the link title and the link text.
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""currentMonth""><a href=""").Append(URLpath).Append("?").Append(CurrentMonth(CalendarDate, CustomParams)).Append("&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & ExternalQuerystringValues & """ title=""").Append(myDateTimeFormat.MonthNames(Month(CalendarDate) - 1)).Append("  ").Append(Year(CalendarDate)).Append(""">").Append(myDateTimeFormat.MonthNames(Month(CalendarDate) - 1)).Append("  ").Append(Year(CalendarDate)).Append("</a></td>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""nextMonth"">")

            If Not _Blog Is Nothing AndAlso _Blog.PostDates.Count > 0 Then
                ' A next link appears when the first PostDates entry falls after the shown month,
                ' or when the shown month is earlier than the current UTC month. Viewing January
                ' 2024 in June 2024 therefore always links forward, even without later posts.
                If _Blog.PostDates(0).Year = CalendarDate.Date.Year And _Blog.PostDates(0).Month > CalendarDate.Date.Month Or _Blog.PostDates(0).Year > CalendarDate.Date.Year Or (DateTime.UtcNow.Date.Year = CalendarDate.Date.Year And DateTime.UtcNow.Date.Month > CalendarDate.Date.Month Or DateTime.UtcNow.Date.Year > CalendarDate.Date.Year) Then
                    sResult.Append("<a href=""").Append(URLpath).Append("?").Append(AddOneMonth(CalendarDate, CustomParams)).Append("&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & ExternalQuerystringValues & """ title=""Go to the next month"">&gt;&gt;</a>")
                Else
                    sResult.Append("&gt;&gt;")
                End If
            Else
                ' With no blog or no post dates, neither arrow is a link.
                sResult.Append("&gt;&gt;")
            End If
            sResult.Append("</td>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</table>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<tr class=""dayNamesRow"">").Append(System.Environment.NewLine)
            ' Each header cell puts the full day name in abbr and shows the abbreviated name, both
            ' from the chosen culture.
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Sunday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Sunday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Monday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Monday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Tuesday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Tuesday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Wednesday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Wednesday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Thursday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Thursday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Friday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Friday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<th align=""center"" abbr=""").Append(myDateTimeFormat.GetDayName(DayOfWeek.Saturday)).Append(""" scope=""col"">").Append(myDateTimeFormat.GetAbbreviatedDayName(DayOfWeek.Saturday)).Append("</th>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>").Append(System.Environment.NewLine)


            ' When the month starts in column 1, no leading row is opened here; the loop opens it
            ' at the first day instead.
            If FirstWeekDay <> 1 Then
                sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<tr class=""weekRow"">" & vbCrLf)
                For iDayIndex = 1 To FirstWeekDay - 1
                    sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""inactiveDay"">&nbsp;</td>" & vbCrLf)
                Next
            End If

            CurrentDay = 1
            ' iDayIndex is the column (1 to 7) of the day being written. A row opens at column 1
            ' and closes at column 7, where the index is reset to 0 so the increment below brings
            ' it back to 1.
            iDayIndex = FirstWeekDay
            While CurrentDay <= MonthDays

                If iDayIndex = 1 Then
                    sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<tr class=""weekRow"">" & vbCrLf)
                End If
                ' PostDate checks whether this day appears in PostDates. Active days link with
                ' month, day and year parameters whose names come from CustomParams, defaulting to
                ' blogmonth, blogday and blogyear.
                If bHasContent AndAlso PostDate(New DateTime(Year(CalendarDate), Month(CalendarDate), CurrentDay), _Blog.PostDates) Then
                    ''has content on this day
                    sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""activeDay""><a href=""").Append(URLpath).Append("?" & GetCustomValue("DynamicBlogMonthParameter", "blogmonth", CustomParams) & "=").Append(Month(CalendarDate)).Append("&amp;" & GetCustomValue("DynamicBlogDayParameter", "blogday", CustomParams) & "=").Append(CurrentDay).Append("&amp;" & GetCustomValue("DynamicBlogYearParameter", "blogyear", CustomParams) & "=").Append(Year(CalendarDate)).Append("&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & ExternalQuerystringValues & """>").Append(CurrentDay).Append("</a></td>" & vbCrLf)
                Else
                    sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""inactiveDay"">").Append(CurrentDay).Append("</td>" & vbCrLf)
                End If
                If iDayIndex = 7 Then
                    sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbCrLf)
                    iDayIndex = 0
                End If
                CurrentDay = CurrentDay + 1
                iDayIndex = iDayIndex + 1
            End While

            ' After the loop, iDayIndex is the column the next day would use, so any value other
            ' than 1 means the last row is partial. A 30-day month starting in column 4 ends on
            ' column 5, leaving 6, so two blank cells are added before the row closes.
            If iDayIndex <> 1 Then
                For iDayIndex = iDayIndex To 7
                    sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td class=""inactiveDay"">&nbsp;</td>" & vbCrLf)
                Next
                sResult.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbCrLf)
            End If

            sResult.Append(vbTab & vbTab & vbTab & vbTab & "</table>").Append(System.Environment.NewLine)
            sResult.Append(vbTab & vbTab & vbTab & "</div>").Append(System.Environment.NewLine)
            ResultValue = sResult.ToString
        Catch ex As Exception
            ' If ThrowException returns instead of throwing, the caller receives Nothing.
            EkException.ThrowException(ex)
            ResultValue = Nothing
        End Try

        Return ResultValue
    End Function

    Public Function GetBlogRecentPosts(ByVal BlogID As Int64, ByVal NumberRecent As Integer) As String
        ' Uses language 0 and the Upcoming date range.
        Return GetBlogRecentPosts(BlogID, NumberRecent, 0)
    End Function

    Public Function GetBlogRecentPosts(ByVal BlogID As Int64, ByVal NumberRecent As Integer, ByVal langID As Integer) As String
        Return GetBlogRecentPosts(BlogID, NumberRecent, langID, EkEnumeration.BlogStartDateRange.Upcoming)
    End Function

    Public Function GetBlogRecentPosts(ByVal BlogID As Int64, ByVal NumberRecent As Integer, ByVal langID As Integer, ByVal blogRange As EkEnumeration.BlogStartDateRange) As String
        Dim _Blog As New BlogData
        Dim ResultValue As String
        Try
            ' A positive NumberRecent is passed to LoadBlog as the count, and any other value is
            ' passed as -1. The date argument is today formatted with the current culture's short
            ' date pattern.
            If NumberRecent > 0 Then
                _Blog = LoadBlog(BlogID, Now.Today.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern), NumberRecent, langID, blogRange)
            Else
                _Blog = LoadBlog(BlogID, Now.Today.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern), -1, langID, blogRange)
            End If

            ' The rendering overload applies the NumberRecent cap again to the loaded content.
            ResultValue = GetBlogRecentPosts(_Blog, BlogID, NumberRecent)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ResultValue = Nothing
        End Try

        Return ResultValue
    End Function

    Public Function GetBlogRecentPosts(ByVal _Blog As BlogData, ByVal BlogID As Int64, ByVal NumberRecent As Integer) As String
        Return GetBlogRecentPosts(_Blog, BlogID, NumberRecent, Nothing)
    End Function

    ''' <summary>
    ''' Returns "" when there is no blog or no content. Otherwise it lists the first items: with 12
    ''' posts and NumberRecent 5 it lists 5, and with NumberRecent 0 it lists all 12. Each item's
    ''' QuickLink is rewritten through UpdateBlogQuickLink with CustomParams.
    ''' </summary>
    Protected Function GetBlogRecentPosts(ByVal _Blog As BlogData, ByVal BlogID As Int64, ByVal NumberRecent As Integer, ByRef CustomParams As Hashtable) As String
        Dim ResultValue As String
        Try
            If Not _Blog Is Nothing Then
                If Not _Blog.Content Is Nothing AndAlso _Blog.Content.Length > 0 Then
                    Dim numrecentposts As Integer = _Blog.Content.Length
                    If NumberRecent > 0 AndAlso numrecentposts > NumberRecent Then
                        numrecentposts = NumberRecent
                    End If
                    ResultValue = "<div class=""blogRecentPosts""><ul>"

                    For i = 0 To numrecentposts - 1
                        ResultValue += "<li><a href="""
                        ResultValue += UpdateBlogQuickLink(_Blog.Content(i).QuickLink, CustomParams)
                        ' Only the title is HTML-encoded here; the link text from
                        ' UpdateBlogQuickLink is inserted into the href as returned.
                        ResultValue += """ class=""blogrecentlink"">" & HttpUtility.HtmlEncode(_Blog.Content(i).Title) & "</a></li>"
                    Next
                    ResultValue += "</ul></div>"
                Else
                    ResultValue = ""
                End If
            Else
                ResultValue = ""
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            ResultValue = Nothing
        End Try

        Return ResultValue
    End Function

    Public Function AddCommentForPost(ByVal bcComment As BlogComment) As Boolean
        Return AddCommentForPost(bcComment, True)
    End Function

    ''' <summary>
    ''' When NeedUserInfo is set and the caller is a signed-in user other than the internal admin,
    ''' the display name, user id and email are overwritten from that user's record before the
    ''' comment is saved.
    ''' </summary>
    Private Function AddCommentForPost(ByVal bcComment As BlogComment, ByVal NeedUserInfo As Boolean) As Boolean
        Dim ResultValue As Boolean = False
        Try
            'Plug in the correct name for signed-in users
            If NeedUserInfo = True And RequestInformationRef.CallerId > 0 And RequestInformationRef.CallerId <> EkConstants.InternalAdmin Then
                Dim ColAdd As Collection
                Try
                    Try
                        ' Any failure in this lookup is swallowed and the comment is still saved.
                        ' If the lookup itself fails, the comment keeps its incoming DisplayName;
                        ' if it fails after the next line runs, DisplayName stays "disp".
                        ColAdd = (New User.EkUser(RequestInformationRef)).GetActiveUserbyID(RequestInformationRef.CallerId)
                        bcComment.DisplayName = "disp"
                        ' A DisplayName that is non-blank after trimming wins; otherwise FirstName
                        ' and LastName are joined with a space.
                        If EkFunctions.DoesKeyExist(ColAdd, "DisplayName") AndAlso ColAdd("DisplayName").ToString.Trim.Length > 0 Then
                            bcComment.DisplayName = ColAdd("DisplayName")
                        Else
                            bcComment.DisplayName = ColAdd("FirstName") + " " + ColAdd("LastName")
                        End If
                        bcComment.UserID = RequestInformationRef.CallerId
                        bcComment.Email = ColAdd("EmailAddr1")
                    Catch ex As Exception

                    End Try
                Finally
                    'fall thru
                End Try

            End If
            ' The return value comes from EkContentRef.AddCommentForPost; it stays False if that
            ' call throws and ThrowException returns.
            ResultValue = EkContentRef.AddCommentForPost(bcComment)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ResultValue
    End Function

    ''' <summary>
    ''' Deletes a Blog Post Comment.
    ''' </summary>
    ''' <param name="postCommentId">The comment id to delete.</param>
    ''' <remarks></remarks>
    Public Sub DeleteBlogPostComment(ByVal postCommentId As Int64)
        Try
            ' The comment id is removed through the task layer's DeleteTasks, with 0 as the second
            ' argument.
            EkTaskRef.DeleteTasks(postCommentId, 0)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region "Misc Common Functions"

    ''' <summary>
    ''' Returns the ecmPopUpWindow script only while m_bPopUpLoaded is False; otherwise it returns
    ''' an empty string. In the script, a ctrl-click or a button value of 1 opens the url in a new
    ''' tab. Width and height both equal to '9999' open the window and then move it to 0,0 and size
    ''' it to the available screen; any other size builds a features string with the given width and
    ''' height.
    ''' </summary>
    Protected Function ecmGetPopupScript() As String
        Dim sb As New System.Text.StringBuilder
        If Not m_bPopUpLoaded Then
            sb.Append("<script type=""text/javascript"">" & vbCrLf)
            sb.Append("function ecmPopUpWindow(url, hWind, nWidth, nHeight, nScroll, nResize, e) {" & vbCrLf)
            sb.Append(" var popupwin,  cToolBar;" & vbCrLf)
            sb.Append("     if(e && (e.ctrlKey || e.button == 1))" & vbCrLf)
            sb.Append("     {" & vbCrLf)
            sb.Append("         window.open(url, '_blank');" & vbCrLf)
            sb.Append("     }" & vbCrLf)
            sb.Append("     else {" & vbCrLf)
            sb.Append("         if(nWidth == '9999' && nHeight == '9999')" & vbCrLf)
            sb.Append("         {" & vbCrLf)
            sb.Append("             cToolBar = 'toolbar=0,location=0,directories=0,status=' + nResize + ',menubar=0,scrollbars=' + nScroll + ',resizable=' + nResize + ',width=' + screen.width + ',height=' + screen.height;" & vbCrLf)
            sb.Append("             popupwin = window.open(url, hWind);" & vbCrLf)
            ' In commerce compliance mode over HTTPS, the move and resize calls are wrapped in a
            ' JavaScript try/catch, so an error there does not stop the function before it returns
            ' popupwin.
            If RequestInformationRef.CommerceSettings.ComplianceMode AndAlso RequestInformationRef.HttpsProtocol = "on" Then
                'moveTo and resizeTo ( nResize ) throw errors so managed in try catch. 
                '(for Chrome)     'moveTo and resizeTo are deprecated https://developers.google.com/web/updates/2016/04/chrome-51-deps-rems#remove_scheduler_postframe
                sb.Append("         try { popupwin.moveTo(0,0);" & vbCrLf)
                ' No line break follows this chunk; the next chunk begins with whitespace, so the
                ' emitted statements stay separate.
                sb.Append("         popupwin.resizeTo(screen.availWidth, screen.availHeight); } catch(err) { } ")
            Else
                sb.Append("         popupwin.moveTo(0,0);" & vbCrLf)
                sb.Append("         popupwin.resizeTo(screen.availWidth, screen.availHeight);")
            End If
            sb.Append("         } else {" & vbCrLf)
            sb.Append("             cToolBar = 'toolbar=0,location=0,directories=0,status=' + nResize + ',menubar=0,scrollbars=' + nScroll + ',resizable=' + nResize + ',width=' + nWidth + ',height=' + nHeight;" & vbCrLf)
            sb.Append("             popupwin = window.open(url, hWind, cToolBar);" & vbCrLf)
            sb.Append("         } " & vbCrLf)
            sb.Append("     }" & vbCrLf)
            sb.Append("return popupwin;" & vbCrLf)
            sb.Append("}" & vbCrLf)
            sb.Append("</script>" & vbCrLf)
        Else
            sb.Length = 0
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Late-bound: an empty input returns "". Otherwise it produces day-month-year, taking the
    ''' month abbreviation from the comma-separated list indexed by the month number. For 5 March
    ''' 2024 this gives "5-" &amp; Months(3) &amp; "-2024", where Months(3) is the fourth
    ''' comma-separated entry.
    ''' </summary>
    Public Function GetInternationalDateOnly(ByVal MyDate) As Object
        Dim strDate
        Dim Months
        strDate = ""
        If Len(MyDate) Then
            Months = Split(GetEnglishMonthsAbbrev, ",")
            strDate = DatePart("d", MyDate) & "-" & Trim(Months(DatePart("m", MyDate))) & "-" & DatePart("yyyy", MyDate)
        End If
        GetInternationalDateOnly = strDate
    End Function

    ''' <summary>
    ''' Seeds a collection with empty DateString and FormatString entries, hands it to
    ''' EkFunctions.GetDateStrings, and reads MonthNameString from the collection it returns. An
    ''' empty result gives "".
    ''' </summary>
    Public Function GetEnglishMonthsAbbrev() As String
        Dim MonthAbbrevString As String
        Dim DateFormattingInfo As Collection
        Dim SiteObj As Jallavik.Cms.Site.EkSite
        MonthAbbrevString = ""
        DateFormattingInfo = New Collection
        DateFormattingInfo.Add("", "DateString")
        DateFormattingInfo.Add("", "FormatString")
        SiteObj = EkSiteRef
        DateFormattingInfo = EkFunctions.GetDateStrings(DateFormattingInfo)
        If DateFormattingInfo.Count > 0 Then
            MonthAbbrevString = DateFormattingInfo("MonthNameString")
        End If
        Return MonthAbbrevString
    End Function
#End Region
#Region "Return currently set EkRequestInformation"
    ''' <summary>
    ''' Returns the same request information object this instance uses, so callers see and share its
    ''' state.
    ''' </summary>
    Public Function GetRequestInformation() As EkRequestInformation Implements IRequestInfoProvider.GetRequestInformation
        Return RequestInformationRef
    End Function
#End Region

#Region "Return user's chosen language"
    ''' <summary>
    ''' Returns the user's language setting (usually assigned in the workarea). Defaults to Language_Type setting in web.config.
    ''' </summary>
    ''' <value>Integer corresponding to <see cref="Jallavik.Cms.Common.EkEnumeration.CMSLanguages"/></value>
    ''' <remarks></remarks>
    Public ReadOnly Property UserLanguage() As Integer
        Get
            Return RequestInformationRef.UserCulture
        End Get
    End Property


#End Region


#Region "XSLT Transform and other related activities"
    Public Function XSLTransform(ByVal XmlDoc As String, ByVal XsltDoc As String, Optional ByVal XsltAsFile As Boolean = False, Optional ByVal XmlAsFile As Boolean = False, Optional ByVal XsltArgs As Xml.Xsl.XsltArgumentList = Nothing, Optional ByVal ReturnExceptionMessage As Boolean = False) As String
        ' Defaults secureOverride to False.
        Return XSLTransform(XmlDoc, XsltDoc, XsltAsFile, XmlAsFile, XsltArgs, ReturnExceptionMessage, False)
    End Function

    ''' <summary>
    ''' Each default parameter is added only when GetParam returns Nothing, so values supplied by
    ''' the caller win. When XsltArgs is passed in, xArgs is the same object, so the defaults added
    ''' here remain in the caller's list after the call.
    ''' </summary>
    Public Function XSLTransform(ByVal XmlDoc As String, ByVal XsltDoc As String, ByVal XsltAsFile As Boolean, ByVal XmlAsFile As Boolean, ByVal XsltArgs As Xml.Xsl.XsltArgumentList, ByVal ReturnExceptionMessage As Boolean, ByVal secureOverride As Boolean) As String
        Dim strHTML As String = ""
        Dim xArgs As Xml.Xsl.XsltArgumentList = XsltArgs
        If XsltArgs Is Nothing Then
            xArgs = New Jallavik.Cms.Xslt.ArgumentList()
        End If
        If (xArgs.GetParam("deviceConfiguration", String.Empty) Is Nothing) Then
            Dim xDoc As Xml.XmlDocument = New Xml.XmlDocument()
            Dim rootNode As Xml.XmlElement = xDoc.CreateElement("root")
            xDoc.AppendChild(rootNode)

            Dim devices As List(Of Jallavik.Cms.Device.CmsDeviceConfigurationData) = UserContext.GetCurrentUserDevice
            If (Not devices Is Nothing AndAlso devices.Count > 0) Then
                For Each dConfig As Jallavik.Cms.Device.CmsDeviceConfigurationData In devices
                    Dim child = xDoc.CreateElement("Name")
                    Dim text As Xml.XmlText = xDoc.CreateTextNode(dConfig.Name)
                    child.AppendChild(text)
                    rootNode.AppendChild(child)
                Next
            Else
                Dim child = xDoc.CreateElement("Name")
                Dim text As Xml.XmlText = xDoc.CreateTextNode(EkEnumeration.DefaultDeviceModels.Default.ToString())
                child.AppendChild(text)
                rootNode.AppendChild(child)
            End If

            Dim xpiter As Xml.XPath.XPathNodeIterator = xDoc.CreateNavigator().[Select]("/*/Name")
            xArgs.AddParam("deviceConfiguration", String.Empty, xpiter)
        End If

        If (xArgs.GetParam("baseURL", String.Empty) Is Nothing) Then

            ' baseURL is whatever FullyQualifyURL returns for an empty path.
            xArgs.AddParam("baseURL", String.Empty, FullyQualifyURL(String.Empty))

        End If

        If (xArgs.GetParam("workareaPath", String.Empty) Is Nothing) Then
            xArgs.AddParam("workareaPath", String.Empty, AppPath)
        End If

        If (xArgs.GetParam("LangType", String.Empty) Is Nothing) Then
            xArgs.AddParam("LangType", String.Empty, Convert.ToString(ContentLanguage))
        End If

        If (xArgs.GetParam("userId", String.Empty) Is Nothing) Then
            xArgs.AddParam("userId", String.Empty, UserId)
        End If

        If (xArgs.GetParam("userTimeZone", String.Empty) Is Nothing) Then
            Dim tz As String = RequestInformationRef.UserTimeZone
            ' An empty user time zone falls back to the system time zone's standard name.
            If (tz = String.Empty) Then
                tz = Common.TimeZoneInfo.GetSystemTimeZone().StandardName
            End If
            xArgs.AddParam("userTimeZone", String.Empty, tz)
        End If

        If (xArgs.GetParam("userCulture", String.Empty) Is Nothing) Then
            xArgs.AddParam("userCulture", String.Empty, RequestInformationRef.UserCulture)
        End If

        Try
            ' If the transform throws and ThrowException returns, strHTML is still "".
            strHTML = EkXml.XSLTransform(XmlDoc, XsltDoc, XsltAsFile, XmlAsFile, xArgs, ReturnExceptionMessage, Nothing, m_RequestInformation.ApplicationPath, secureOverride)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return strHTML
    End Function

    ''' <summary>
    ''' XML is always treated as a string, and any exception message is returned in the output;
    ''' XsltFile chooses whether DisplayXslt is a path or markup.
    ''' </summary>
    Public Function TransformXsltPackage(ByVal [XML] As String, ByVal DisplayXslt As String, ByVal XsltFile As Boolean) As String
        Return XSLTransform(XML, DisplayXslt, XsltFile, , , True)
    End Function
    ''' <summary>
    ''' Both the XML and the XSLT are treated as strings, and exception messages are returned in the
    ''' output.
    ''' </summary>
    Public Function TransformXSLT(ByVal [XML] As String, ByVal XSLT As String) As String
        Return XSLTransform(XML, XSLT, False, , , True)
    End Function

#End Region

#Region "Toolbar and other related activities"
    Public ReadOnly Property EkToolbarRef() As Object
        Get
            ' Every read creates a new instance by reflection, passing m_RequestInformation to the
            ' constructor, and overwrites m_EkWebMenu. Type.GetType is called with throwOnError
            ' True, so a missing type throws instead of returning Nothing.
            m_EkWebMenu = Activator.CreateInstance(Type.GetType("Jallavik.Cms.ToolBar.EkWebMenu, Jallavik.Cms.ToolBar", True), m_RequestInformation)
            EkToolbarRef = m_EkWebMenu
        End Get
    End Property

    ''' <summary>
    ''' Properties are set late-bound on an Object: the size comes from cookies, request details
    ''' come from server variables only when a context exists, and FolderId is set only for a
    ''' non-empty folderid cookie. Any failure is rethrown as a new Exception carrying only the
    ''' original message plus a method tag.
    ''' </summary>
    Public Function CreateToolbarObj() As Object
        Dim toolbar As Object = Nothing
        Try
            toolbar = Me.EkToolbarRef
            toolbar.Height = CType(ecmCookie("height"), Integer)
            toolbar.Width = CType(ecmCookie("width"), Integer)
            If (EkFunctions.IsContextValid()) Then
                toolbar.QueryString = HttpContext.Current.Request.ServerVariables("QUERY_STRING")
                toolbar.URL = HttpContext.Current.Request.ServerVariables("URL")
                toolbar.UserAgent = HttpContext.Current.Request.ServerVariables("http_user_agent")
            End If
            toolbar.cmsPreview = Me.CmsPreview
            toolbar.NewSite = ecmCookie("new_site")
            If ecmCookie("folderid") <> "" Then
                toolbar.FolderId = CType(ecmCookie("folderid"), Int64)
            End If
            toolbar.FolderPath = ecmCookie("folderpath")
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[CreateToolbarobj]"))
        End Try
        Return toolbar
    End Function

#End Region

#Region "Renders multi-value dropdown in html. Populates values by getting content style sheet"
    ''' <summary>
    ''' A list containing a comma becomes a select element, with the entry that exactly equals
    ''' selectedExt marked selected. The match is case-sensitive and untrimmed, so in "htm, aspx"
    ''' the second entry is " aspx". Any other list is shown as text with a hidden input of the same
    ''' name, so the form posts a value in both cases.
    ''' </summary>
    Public Function RenderHTML_RedirExtensionDD(ByVal DropDownName As String, ByVal selectedExt As String, ByVal CommaSeperateList As String) As String

        Dim aExt(0) As String, sRet As String
        sRet = ""
        Dim selected As String
        If InStr(CommaSeperateList, ",") > 0 Then
            aExt = Split(CommaSeperateList, ",")

            sRet = sRet & "<select name=""" & HttpUtility.HtmlAttributeEncode(DropDownName) & """ id=""" & HttpUtility.HtmlAttributeEncode(DropDownName) & """>"
            For nii As Integer = 0 To UBound(aExt)
                selected = ""
                If aExt(nii) = selectedExt Then
                    selected = "selected"
                End If
                sRet = sRet & "<option value=""" & HttpUtility.HtmlAttributeEncode(aExt(nii)) & """ " & selected & " >" & HttpUtility.HtmlEncode(aExt(nii)) & "</option>"
            Next
            sRet = sRet & "</select>"
        Else
            ''Render Text box
            sRet = HttpUtility.HtmlEncode(CommaSeperateList) & "<input type=""hidden"" name=""" & HttpUtility.HtmlAttributeEncode(DropDownName) & """ value=""" & HttpUtility.HtmlAttributeEncode(CommaSeperateList) & """>"

        End If

        Return sRet
    End Function
#End Region

    ''' <summary>
    ''' Returns the xpaths for the given XML folder definition
    ''' </summary>
    ''' <param name="XML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetXPaths(ByVal [XML] As String) As Collection
        ' Returns an empty collection for empty input or an empty transform result.
        Dim xPathsColl As Collection

        Dim unpackageTransform As String
        Dim strXsltDir As String
        xPathsColl = New Collection
        If [XML] = String.Empty Then
            Return xPathsColl
        End If

        Dim fieldListNodes As Xml.XmlNodeList = Nothing
        Dim node As Xml.XmlNode = Nothing
        Try
            'unpackage the folder xml into design xml
            strXsltDir = EkFunctions.QualifyURL(m_RequestInformation.PhysicalAppPath, "ContentDesigner/")
            ' The inner transform applies unpackageDesign.xslt from the ContentDesigner folder
            ' under the physical app path, and its output is fed to DesignToFieldList.xslt. Both
            ' stylesheets are loaded as files and the XML as a string.
            unpackageTransform = EkXml.XSLTransform(EkXml.XSLTransform([XML], EkFunctions.QualifyURL(strXsltDir, "unpackageDesign.xslt"), True, False, Nothing, False, Nothing, m_RequestInformation.ApplicationPath, False), EkFunctions.QualifyURL(strXsltDir, "DesignToFieldList.xslt"), True, False, Nothing, False, Nothing, m_RequestInformation.ApplicationPath, False)
            If Len(unpackageTransform) > 0 Then
                Dim fieldListDoc As New Xml.XmlDocument
                fieldListDoc.LoadXml(unpackageTransform)
                ' The xpath attribute of each field under fieldlist is added to the collection in
                ' document order, duplicates included.
                fieldListNodes = fieldListDoc.SelectNodes("/fieldlist/field/@xpath")
                For Each node In fieldListNodes
                    xPathsColl.Add(node.Value)
                Next
            End If
        Catch ex As Exception
            Throw ex
        Finally
            fieldListNodes = Nothing
            node = Nothing
        End Try

        Return xPathsColl
    End Function

End Class
