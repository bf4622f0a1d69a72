Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.Generic
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports System.Xml
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.DataIO
Partial Public Class EkModule

#Region " Generate XML "

#Region " CalendarEventCollection"

    ''' <summary>
    ''' A  function to populate the XML for events within a date range
    ''' </summary>
    ''' <param name="calendarID">the calendar ID </param>
    ''' <param name="startDate">the start date of the window of time to display</param>
    ''' <param name="endDate">the last date of the window of time to display</param>
    ''' <returns>a collection of dates that contain events</returns>
    ''' <remarks>This function is only for use with the event calendar datafolder. </remarks>
    Private Function generate_calendarEventCol(ByVal calendarID As Long, ByVal startDate As Date, ByVal endDate As Date) As Collection
        ' The whole body runs inside this Try, so any failure, including the date check below, is
        ' rethrown with the method tag appended and the original exception kept as the inner
        ' exception.
        Try

            ' Each key of returnCol is a day's short date string, and each item is a per-day
            ' Collection holding an "Events" sub-collection and a "hasevents" flag; later lookups
            ' by the event's start date depend on this shape.
            Dim returnCol As New Collection
            Dim eventcol As New Collection
            Dim eventfolder As EkContent = New EkContent
            Dim eventdataci As System.Globalization.CultureInfo
            Dim tabs As String
            Dim dateEventCol As Collection
            Dim eventTypeCol As Collection
            ' Six tabs indent each child element, one level deeper than the five-tab event element
            ' written below.
            tabs = vbTab & vbTab & vbTab & vbTab & vbTab & vbTab
            Dim emodrw As EkModuleRW = New EkModuleRW(m_RequestInfo)

            ' Checked before any lookup, so an inverted range never reaches the data layer.
            If (startDate > endDate) Then
                Throw (New Exception("Start Date may not be greater than the end date. "))
            End If

            Try
                ' The culture built from the request's content language controls the localized
                ' date and time text; if building it throws, a fixed fallback culture is used so
                ' the method can go on.
                eventdataci = New System.Globalization.CultureInfo(m_RequestInfo.ContentLanguage, False)
            Catch ex As Exception
                eventdataci = New System.Globalization.CultureInfo(1033, False) 'used as back up
            End Try

            'This sets up DateTime variables (for formatting) in specific language set by user
            Dim eventDtfi As System.Globalization.DateTimeFormatInfo = New System.Globalization.DateTimeFormatInfo()
            ' Only the culture's own format info is used; the instance created on the line above
            ' is replaced here.
            eventDtfi = eventdataci.DateTimeFormat

            Dim processingDate As Date = startDate
            ' lastDate is one day past endDate and the loop test is inclusive, so one key too many
            ' is made: start the 1st and end the 3rd give keys for the 1st, 2nd, 3rd and 4th.
            Dim lastDate As Date = DateAdd(DateInterval.Day, 1, endDate)
            Do While processingDate <= lastDate

                dateEventCol = New Collection
                ' A VB Collection throws on a duplicate key, but each pass adds one day, so every
                ' key is distinct.
                returnCol.Add(dateEventCol, FormatDateTime(processingDate, vbShortDate), , )

                ' The outer per-day collection is already stored in returnCol, so reusing the
                ' variable here only makes the inner "Events" list for that day.
                dateEventCol = New Collection
                returnCol(FormatDateTime(processingDate, vbShortDate)).Add(dateEventCol, "Events")
                ' Starts as False and is switched to True when the first event for that day is
                ' placed.
                returnCol(FormatDateTime(processingDate, vbShortDate)).Add(False, "hasevents")

                processingDate = DateAdd(DateInterval.Day, 1, processingDate)
            Loop



            'eventcol now contains all the events for the date range
            eventcol = emodrw.GetAllEventsForDateRange(calendarID, startDate, endDate)
            Dim theString As Text.StringBuilder
            Dim cag As String


            'for each event returned in the data window, generate XML
            For Each eventData As Collection In eventcol

                'Process each event

                theString = New Text.StringBuilder
                ' One fragment is built per event and stored on the event itself under "eventxml",
                ' not joined into a single document here.
                theString.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<event eventid=""" & eventData.Item("eventid") & """ langid=""" & eventData.Item("ContentLanguage") & """>" & vbCrLf)
                theString.Append(tabs & "<calendarid>" & eventData.Item("calendarid") & "</calendarid>" & vbCrLf)
                theString.Append(tabs & "<eventtitle>" & escapeXML(eventData.Item("eventtitle")) & "</eventtitle>" & vbCrLf)
                theString.Append(tabs & "<eventlocation>" & escapeXML(eventData.Item("eventlocation")) & "</eventlocation>" & vbCrLf)
                theString.Append(tabs & "<year>" & eventData.Item("year") & "</year>" & vbCrLf)
                theString.Append(tabs & "<month>" & eventData.Item("month") & "</month>" & vbCrLf)
                theString.Append(tabs & "<day>" & eventData.Item("day") & "</day>" & vbCrLf)
                ' The start time goes through FormatDateTime and back to a Date so it can be
                ' formatted with the culture's patterns: "d" gives the short date, "D" the long
                ' date, and "t" and "T" the short and long times further down.
                theString.Append(tabs & "<eventdate>" & (Convert.ToDateTime(FormatDateTime(eventData.Item("starttime"), DateFormat.GeneralDate))).ToString("d", eventDtfi) & "</eventdate>" & vbCrLf)
                theString.Append(tabs & "<eventdatelong>" & (Convert.ToDateTime(FormatDateTime(eventData.Item("starttime"), DateFormat.GeneralDate))).ToString("D", eventDtfi) & "</eventdatelong>" & vbCrLf)
                ' Unlike eventdate, this uses FormatDateTime with no culture argument, so it
                ' follows the server's current culture rather than the content language.
                theString.Append(tabs & "<eventdateserver>" & FormatDateTime(eventData.Item("starttime"), DateFormat.ShortDate) & "</eventdateserver>" & vbCrLf)
                theString.Append(tabs & "<eventdescription>" & escapeXML(eventData.Item("eventdescription")) & "</eventdescription>" & vbCrLf)
                theString.Append(tabs & "<authorslastname>" & escapeXML(eventData.Item("authorslastname")) & "</authorslastname>" & vbCrLf)
                theString.Append(tabs & "<authorsfirstname>" & escapeXML(eventData.Item("authorsfirstname")) & "</authorsfirstname>" & vbCrLf)
                theString.Append(tabs & "<starttime>" & eventData("starttime") & "</starttime>" & vbCrLf)
                theString.Append(tabs & "<showstarttime>" & eventData("showstarttime") & "</showstarttime>" & vbCrLf)
                theString.Append(tabs & "<availevtype>" & eventData("availevtype") & "</availevtype>" & vbCrLf)
                theString.Append(tabs & "<reqevtype>" & eventData("reqevtype") & "</reqevtype>" & vbCrLf)
                theString.Append(tabs + "<eventtypelabel>" & escapeXML(eventData.Item("eventtypelabel")) & "</eventtypelabel>" & vbCrLf)
                theString.Append(tabs & "<displaystarttime>" & (Convert.ToDateTime(FormatDateTime(eventData.Item("starttime"), DateFormat.GeneralDate))).ToString("t", eventDtfi) & "</displaystarttime>" & vbCrLf)
                theString.Append(tabs & "<displaystarttimelong>" & (Convert.ToDateTime(FormatDateTime(eventData.Item("starttime"), DateFormat.GeneralDate))).ToString("T", eventDtfi) & "</displaystarttimelong>" & vbCrLf)
                theString.Append(tabs & "<endtime>" & eventData("endtime") & "</endtime>" & vbCrLf)
                theString.Append(tabs & "<displayendtime>" & (Convert.ToDateTime(FormatDateTime(eventData.Item("endtime"), DateFormat.GeneralDate))).ToString("t", eventDtfi) & "</displayendtime>" & vbCrLf)
                theString.Append(tabs & "<displayendtimelong>" & (Convert.ToDateTime(FormatDateTime(eventData.Item("endtime"), DateFormat.GeneralDate))).ToString("T", eventDtfi) & "</displayendtimelong>" & vbCrLf)
                theString.Append(tabs & "<showendtime>" & eventData("showendtime") & "</showendtime>" & vbCrLf)
                theString.Append(tabs & "<contentid>" & eventData("contentid") & "</contentid>" & vbCrLf)
                theString.Append(tabs & "<contentlanguage>" & eventData("contentlanguage") & "</contentlanguage>" & vbCrLf)
                theString.Append(tabs & "<useqlink>" & eventData("useqlink") & "</useqlink>" & vbCrLf)
                theString.Append(tabs & "<launchnewbrowser>" & eventData("launchnewbrowser") & "</launchnewbrowser>" & vbCrLf)
                ' The qlink element is written only when a link exists, so consumers must allow it
                ' to be absent.
                If eventData.Item("qlink") <> "" Then
                    cag = eventData.Item("qlink")

                    If Not (cag.IndexOf("window.open") <> -1 Or cag.ToLower.IndexOf("http://") <> -1) Then
                        cag = EkFunctions.FixHyperlink(cag, m_RequestInfo.HostUrl)
                    End If
                    theString.Append(tabs & "<qlink>" & escapeXML(cag) & "</qlink>" & vbCrLf)
                End If
                theString.Append(tabs & "<locationlabel>" & escapeXML(eventData.Item("locationlabel")) & "</locationlabel>" & vbCrLf)
                theString.Append(tabs & "<startlabel>" & escapeXML(eventData.Item("startlabel")) & "</startlabel>" & vbCrLf)
                theString.Append(tabs & "<endlabel>" & escapeXML(eventData.Item("endlabel")) & "</endlabel>" & vbCrLf)

                theString.Append(tabs & "<forwardonly>" & eventData("forwardonly") & "</forwardonly>" & vbCrLf)

                theString.Append(tabs & "<longdescription>")
                ' When the flag is 1 the text is escaped and its CRLF breaks become br tags;
                ' otherwise LongDescription is appended exactly as stored.
                If eventData("LongDescriptionAvail") = 1 Then
                    theString.Append(vbTextToXHTMLString(eventData("LongDescription")))
                Else
                    theString.Append(eventData("LongDescription"))
                End If
                theString.Append(tabs & "</longdescription>" & vbCrLf)


                theString.Append(tabs & "<eventtypes>" & vbCrLf)
                ' An event with no type list still gets an empty eventtypes element, so the
                ' element is always present.
                If Not (eventData.Item("eventtypes") Is Nothing) Then
                    'add event types
                    For Each eventTypeCol In eventData.Item("eventtypes")

                        theString.Append(tabs & vbTab & "<eventtype id=""" & eventTypeCol.Item("EventTypeID") & """/>" & vbCrLf)


                    Next
                End If



                theString.Append(tabs & "</eventtypes>" & vbCrLf)


                theString.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "</event>" & vbCrLf)


                ' The XML is kept as a StringBuilder inside the event collection, and the whole
                ' event collection is what gets filed under its day.
                eventData.Add(theString, "eventxml", , )
                ' The day is found by the event's start date in short date form; an event whose
                ' start date has no key in returnCol makes the indexer throw, and the outer Catch
                ' wraps the error. VB Collection keys ignore case, so "startTime" and "events"
                ' match the keys added above.
                If Not (returnCol(FormatDateTime(eventData.Item("starttime"), DateFormat.ShortDate))("hasevents")) Then
                    ' Collection items cannot be overwritten, so the flag is removed and added
                    ' again as True; the check above means this happens only once per day.
                    returnCol(FormatDateTime(eventData.Item("startTime"), DateFormat.ShortDate)).remove("hasevents")
                    returnCol(FormatDateTime(eventData.Item("startTime"), DateFormat.ShortDate)).add(True, "hasevents")

                End If

                returnCol(FormatDateTime(eventData.Item("startTime"), DateFormat.ShortDate))("events").add(eventData)
            Next


            ' Every day in the range is returned, including days with no events, whose hasevents
            ' stays False.
            generate_calendarEventCol = returnCol

        Catch ex As Exception

            Throw (New Exception(ex.Message + " [EkModule->generate_calendarEventCol] ", ex))

        End Try

    End Function
    ''' <summary>
    ''' Encodes plain text as an XHTML string, turning line breaks into br tags
    ''' </summary>
    ''' <param name="instring">The string to be converted</param>
    ''' <returns></returns>
    Public Function vbTextToXHTMLString(ByVal instring As String) As String

        ' "&" must be replaced first; doing it later would re-escape the entities made below, so
        ' "a<b" would end as "a&#38;lt;b" instead of "a&lt;b".
        instring = instring.Replace("&", "&#38;")
        instring = instring.Replace("<", "&lt;")
        instring = instring.Replace(">", "&gt;")
        instring = instring.Replace("'", "&#39;")
        instring = instring.Replace("""", "&#34;")
        ' Breaks become br tags only after escaping, so their angle brackets survive. Only CRLF
        ' pairs are converted; a lone CR or LF is left in the text. A Nothing input fails on the
        ' first Replace.
        instring = instring.Replace(vbCrLf, "<br/>")
        Return instring
    End Function

    ''' <summary>
    ''' A VB-safe method to determine the week of the month for a given date  
    ''' </summary>
    ''' <param name="inDate">The date to check</param>
    ''' <returns>The week of the month of that date given appropriate regional settings. </returns>
    ''' <remarks></remarks>
    Private Function determineWeekOfMonth(ByVal indate As Date) As Integer
        ' Failures are rethrown with the method tag, but without the original exception attached
        ' as inner.
        Try
            Dim firstdateofthemonth As Date
            Dim firstWeek As Integer
            Dim ethisWeek As Integer
            Dim result As Integer

            ' The first day of the same month is the baseline for counting weeks.
            firstdateofthemonth = DateSerial(DatePart(DateInterval.Year, indate), DatePart(DateInterval.Month, indate), 1)

            ' DatePart's default week rules apply (weeks start on Sunday, and week 1 holds January
            ' 1), so both week numbers use the same rules.
            firstWeek = DatePart(DateInterval.WeekOfYear, firstdateofthemonth)
            ethisWeek = DatePart(DateInterval.WeekOfYear, indate)
            ' Because both dates are in the same month and year, the difference of their year-week
            ' numbers plus one gives a value from 1 upward; if the 1st falls in week 10 and the
            ' date in week 12, the result is 3.
            result = ethisWeek - firstWeek + 1

            'Return just the week of the month
            Return result

        Catch ex As Exception

            Throw (New Exception(ex.Message + " [EkModule->determineWeekOfMonth] "))

        End Try


    End Function

    ''' <summary>
    ''' Gets a full requestinfo xml object for the current request information values.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CurrentRequestInfoXML() As StringBuilder
        ' Elements follow in a fixed order with no whitespace between them, and each property
        ' value is turned into text by string concatenation.
        Dim strRequestInfoXML As New StringBuilder
        'build RequestInfo XML

        strRequestInfoXML.Append("<requestinfo>")
        strRequestInfoXML.Append("<applicationpath>" & m_RequestInfo.ApplicationPath & "</applicationpath>")
        strRequestInfoXML.Append("<appimgpath>" & m_RequestInfo.AppImgPath & "</appimgpath>")
        strRequestInfoXML.Append("<callerid>" & m_RequestInfo.CallerId & "</callerid>")
        strRequestInfoXML.Append("<contentlanguage>" & m_RequestInfo.ContentLanguage & "</contentlanguage>")
        strRequestInfoXML.Append("<cookiesite>" & m_RequestInfo.CookieSite & "</cookiesite>")
        strRequestInfoXML.Append("<workareadateformat>" & m_RequestInfo.WorkAreaDateFormat & "</workareadateformat>")
        strRequestInfoXML.Append("<declineadminbehavior>" & m_RequestInfo.DeclineAdminBehavior & "</declineadminbehavior>")
        strRequestInfoXML.Append("<defaultcontentlanguage>" & m_RequestInfo.DefaultContentLanguage & "</defaultcontentlanguage>")
        strRequestInfoXML.Append("<enablemultilingual>" & m_RequestInfo.EnableMultilingual & "</enablemultilingual>")
        strRequestInfoXML.Append("<filterbylanguage>" & m_RequestInfo.FilterByLanguage & "</filterbylanguage>")
        strRequestInfoXML.Append("<hostport>" & m_RequestInfo.HostPort & "</hostport>")
        strRequestInfoXML.Append("<hosturl>" & m_RequestInfo.HostUrl & "</hosturl>")
        strRequestInfoXML.Append("<httpsprotocol>" & m_RequestInfo.HttpsProtocol & "</httpsprotocol>")
        strRequestInfoXML.Append("<loggedinusername>" & m_RequestInfo.LoggedInUsername & "</loggedinusername>")
        strRequestInfoXML.Append("<mailformat>" & m_RequestInfo.MailFormat & "</mailformat>")
        strRequestInfoXML.Append("<menudisplay>" & m_RequestInfo.MenuDisplay & "</menudisplay>")
        strRequestInfoXML.Append("<originallanguageid>" & m_RequestInfo.OriginalLanguageId & "</originallanguageid>")
        strRequestInfoXML.Append("<previewmode>" & m_RequestInfo.PreviewMode & "</previewmode>")
        strRequestInfoXML.Append("<redirectormanext>" & m_RequestInfo.RedirectorManExt & "</redirectormanext>")
        strRequestInfoXML.Append("<redirectoron>" & m_RequestInfo.RedirectorOn & "</redirectoron>")
        strRequestInfoXML.Append("<sitepath>" & m_RequestInfo.SitePath & "</sitepath>")
        strRequestInfoXML.Append("<uniqueid>" & m_RequestInfo.UniqueId & "</uniqueid>")
        strRequestInfoXML.Append("<userculture>" & m_RequestInfo.UserCulture & "</userculture>")
        strRequestInfoXML.Append("<userid>" & m_RequestInfo.UserId & "</userid>")
        strRequestInfoXML.Append("<usermenutype>" & m_RequestInfo.UserMenuType & "</usermenutype>")
        strRequestInfoXML.Append("<xmlpath>" & m_RequestInfo.XmlPath & "</xmlpath>")
        strRequestInfoXML.Append("</requestinfo>")

        ' The builder is returned rather than a string, so a caller can keep appending to it.
        Return strRequestInfoXML
    End Function

#End Region

    ''' <summary>
    ''' Gets the folder data for the given folder ID from the list of all folders.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFolder(ByVal inFolderID As Long) As Collection
        ' Every folder's data is loaded first, and the requested folder is then looked up from
        ' that full set.
        Dim emodrw As EkModuleRW = New EkModuleRW(m_RequestInfo)
        Dim allFolders As New Collection
        Dim returnCol As New Collection
        allFolders = emodrw.getAllFolderData
        ' The result of pGetFoldRecurs is returned unchanged; the empty collections created above
        ' are replaced and never used.
        returnCol = pGetFoldRecurs(inFolderID, allFolders)
        Return returnCol
    End Function
#End Region

End Class
