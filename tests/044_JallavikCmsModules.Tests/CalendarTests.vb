Imports System.Reflection
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Modules
Imports Xunit

''' <summary>
''' Adding a calendar event: the checks that run before any database is reached, and the
''' recurrence rule that spreads a recurring event over its dates.
''' </summary>
Public Class CalendarTests

    Private Shared Function NewEvent(ByVal startTime As DateTime, ByVal endTime As DateTime) As Collection
        Dim calendarEvent As New Collection()
        calendarEvent.Add(3L, "CalendarID")
        calendarEvent.Add(startTime, "StartTime")
        calendarEvent.Add(endTime, "EndTime")
        calendarEvent.Add(0L, "RecursionID")
        Return calendarEvent
    End Function

    <Fact>
    Public Sub AnEventEndingBeforeItStartsIsRefused()
        Dim calendar As New EkModule(New EkRequestInformation())
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Function() calendar.AddCalendarEvent(NewEvent(New DateTime(2024, 5, 2, 10, 0, 0), New DateTime(2024, 5, 1, 9, 0, 0))))
        Assert.Contains("Start Date should be before End Date.", refused.Message)
        Assert.Contains("Start Time should be before End Time.", refused.Message)
    End Sub

    <Fact>
    Public Sub AVisitorWhoIsNotLoggedInMayNotAddEvents()
        Dim calendar As New EkModule(New EkRequestInformation())
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Function() calendar.AddCalendarEvent(NewEvent(New DateTime(2024, 5, 1, 9, 0, 0), New DateTime(2024, 5, 1, 10, 0, 0))))
        Assert.Equal("The current user does not have permissions for this request", refused.Message)
    End Sub

    <Fact>
    Public Sub MonthlyByWeekdayRepeatsTheSameWeekdayOfTheSameWeek()
        ' 14 May 2024 is the second Tuesday of May: the event recurs on the second Tuesday of
        ' each month until the end date.
        Dim dates As String = CStr(GetType(EkModule).GetMethod("DateList_MonthlyByWeekday", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(New EkModule(New EkRequestInformation()), New Object() {New DateTime(2024, 5, 14), New DateTime(2024, 8, 31)}))
        Assert.Equal(New DateTime() {New DateTime(2024, 5, 14), New DateTime(2024, 6, 11), New DateTime(2024, 7, 9), New DateTime(2024, 8, 13)},
                     dates.Split(","c).Select(Function(d) DateTime.Parse(d)).ToArray())
    End Sub

    <Fact>
    Public Sub MonthlyByDayStopsAtTheEndDate()
        ' 31 January recurs on the 31st, or the month's last day, until 30 March: the 31 March
        ' occurrence lies after the end date.
        Dim dates As String = CStr(GetType(EkModule).GetMethod("DateList_MonthlyByDay", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(New EkModule(New EkRequestInformation()), New Object() {New DateTime(2024, 1, 31), New DateTime(2024, 3, 30)}))
        Assert.Equal(New DateTime() {New DateTime(2024, 1, 31), New DateTime(2024, 2, 29)},
                     dates.Split(","c).Select(Function(d) DateTime.Parse(d)).ToArray())
    End Sub

    <Fact>
    Public Sub MonthlyByWeekdayStopsAtTheEndDate()
        ' 8 May 2024 is the second Wednesday of May. The second Wednesday of August is the
        ' 14th, after the end date of 10 August.
        Dim dates As String = CStr(GetType(EkModule).GetMethod("DateList_MonthlyByWeekday", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(New EkModule(New EkRequestInformation()), New Object() {New DateTime(2024, 5, 8), New DateTime(2024, 8, 10)}))
        Assert.Equal(New DateTime() {New DateTime(2024, 5, 8), New DateTime(2024, 6, 12), New DateTime(2024, 7, 10)},
                     dates.Split(","c).Select(Function(d) DateTime.Parse(d)).ToArray())
    End Sub

    <Fact>
    Public Sub LongDescriptionTextIsEscapedOnce()
        Assert.Equal("2 &lt; 3 &#38; 4 &gt; 1", New EkModule(New EkRequestInformation()).vbTextToXHTMLString("2 < 3 & 4 > 1"))
    End Sub

    <Fact>
    Public Sub TheRenderedCalendarKeepsEscapedTextAsTextAndDecodesOnlyItsScript()
        ' The stylesheet path is written with backslashes and must read as a drive path; under
        ' Mono "C:/" is a folder "C:" in the working folder.
        Dim site As String = "C:/" & Guid.NewGuid().ToString("N")
        IO.Directory.CreateDirectory(site & "/xslt")
        IO.File.WriteAllText(site & "/xslt/calendar_event.xsl", "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/""><div><script>if (1 &lt; 2 &amp;&amp; go) {}</script><p>&lt;b&gt;x&lt;/b&gt;</p></div></xsl:template></xsl:stylesheet>")
        Try
            Dim shown As String = New EkModule(New EkRequestInformation() With {.PhysicalAppPath = site & "/", .AppXSLTPath = "xslt"}).OutputRenderedCalendarHTML(3, "event", New DateTime(2024, 5, 1), New DateTime(2024, 5, 1))
            Assert.Equal("<div><script>if (1 < 2 && go) {}</script><p>&lt;b&gt;x&lt;/b&gt;</p></div>", shown)
        Finally
            IO.Directory.Delete(site, True)
        End Try
    End Sub

End Class
