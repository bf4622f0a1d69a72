' Reads calendar events through EkModuleRW and reshapes them into keyed Collection objects for
' callers: a single event, the events of a date range, a month, or one day. Each public method
' builds its own EkModuleRW from m_RequestInfo, so the methods share no state beyond that request
' information. GetEventByID is the only method that chains the others. For a recurring event, it
' calls GetDatesByRecursionID to get the series' first and last dates, and
' GetAssociatedByRecursionID to get the related IDs string. GetAllEventsForTheDay fetches the
' whole month and filters it, rather than querying a single day.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

Partial Public Class EkModule

    ''' <summary>
    ''' Returns a new Collection built from the data layer's event record, with start and end times
    ''' rewritten for recurring events and a readable recursion type added.
    ''' </summary>
    Public Function GetEventByID(ByVal EvntID As Long) As Collection
        Dim dataObj As EkModuleRW
        Dim objEvnt As Collection
        dataObj = New EkModuleRW(m_RequestInfo)
        Dim AssocRecursIDs As String
        Dim EvntInfoHash As Collection
        Dim tmpStartDate As Date
        Dim tmpEndDate As Date
        Try
            objEvnt = dataObj.GetEventByID(EvntID, True)
            ' Turns the numeric recursion type into a name stored under "RecursionType" on the
            ' fetched record; that key is copied into the result further down.
            Select Case CInt(objEvnt.Item("RecursionTypeInt"))
                Case 0
                    objEvnt.Add("daily", "RecursionType")
                Case 1
                    objEvnt.Add("weekly", "RecursionType")
                Case 2
                    objEvnt.Add("monthlybyday", "RecursionType")
                Case 3
                    objEvnt.Add("monthlybyweekday", "RecursionType")
                Case 4
                    objEvnt.Add("yearlybymonthbyday", "RecursionType")
                Case 5
                    objEvnt.Add("yearlybymonthbyweekday", "RecursionType")
                ' Any value outside 0 to 5 is treated as daily.
                Case Else
                    objEvnt.Add("daily", "RecursionType")
            End Select

            EvntInfoHash = New Collection
            AssocRecursIDs = ""
            ' A RecursionID above zero marks the event as part of a series; zero or less keeps the
            ' event's own times.
            If (objEvnt.Item("RecursionID") > 0) Then

                If GetDatesByRecursionID(tmpStartDate, tmpEndDate, objEvnt.Item("RecursionID")) = True Then
                    Dim tmpDateTime As Date
                    Dim tmpDateTime1 As Date
                    tmpDateTime = Convert.ToDateTime(objEvnt.Item("StartTime"))
                    tmpDateTime1 = Convert.ToDateTime(objEvnt.Item("EndTime"))
                    ' Keeps the calendar date from the series bounds but takes hour and minute
                    ' from the event's own times, and drops the seconds. For example, a StartTime
                    ' of 14:05:40 on the series' first date becomes that date at 02:05:00 PM.
                    tmpDateTime = New DateTime(tmpStartDate.Year, tmpStartDate.Month, tmpStartDate.Day, tmpDateTime.Hour, tmpDateTime.Minute, 0)
                    tmpDateTime1 = New DateTime(tmpEndDate.Year, tmpEndDate.Month, tmpEndDate.Day, tmpDateTime1.Hour, tmpDateTime1.Minute, 0)
                    EvntInfoHash.Add(tmpDateTime.ToString("dd-MMM-yyyy hh:mm:ss tt"), "StartTime")
                    EvntInfoHash.Add(tmpDateTime1.ToString("dd-MMM-yyyy hh:mm:ss tt"), "EndTime")
                Else
                    EvntInfoHash.Add(objEvnt.Item("StartTime"), "StartTime")
                    EvntInfoHash.Add(objEvnt.Item("EndTime"), "EndTime")
                End If
                ' Fills AssocRecursIDs by reference. For non-recurring events it stays an empty
                ' string, so the "AssociatedRecursIDs" key is always present.
                Call GetAssociatedByRecursionID(AssocRecursIDs, objEvnt.Item("RecursionID")) 'In:OUT
            Else
                EvntInfoHash.Add(objEvnt.Item("StartTime"), "StartTime")
                EvntInfoHash.Add(objEvnt.Item("EndTime"), "EndTime")

            End If
            EvntInfoHash.Add(AssocRecursIDs, "AssociatedRecursIDs")

            ' ActualTime always holds the event's original StartTime, even when StartTime above
            ' was moved to the series' first date.
            EvntInfoHash.Add(objEvnt.Item("StartTime"), "ActualTime")
            EvntInfoHash.Add(objEvnt.Item("EventID"), "EventID")
            EvntInfoHash.Add(objEvnt.Item("CalendarID"), "CalendarID")
            EvntInfoHash.Add(objEvnt.Item("EventTitle"), "EventTitle")
            EvntInfoHash.Add(objEvnt.Item("EventLocation"), "EventLocation")
            EvntInfoHash.Add(objEvnt.Item("Year"), "Year")
            EvntInfoHash.Add(objEvnt.Item("Month"), "Month")
            EvntInfoHash.Add(objEvnt.Item("Day"), "Day")
            EvntInfoHash.Add(objEvnt.Item("EventDescription"), "EventDescription")
            EvntInfoHash.Add(objEvnt.Item("AuthorsLastName"), "AuthorsLastName")
            EvntInfoHash.Add(objEvnt.Item("AuthorsFirstName"), "AuthorsFirstName")
            EvntInfoHash.Add(objEvnt.Item("ShowStartTime"), "ShowStartTime")
            EvntInfoHash.Add(objEvnt.Item("DisplayStartTime"), "DisplayStartTime")
            EvntInfoHash.Add(objEvnt.Item("ShowEndTime"), "ShowEndTime")
            EvntInfoHash.Add(objEvnt.Item("DisplayEndTime"), "DisplayEndTime")
            EvntInfoHash.Add(objEvnt.Item("ContentID"), "ContentID")
            EvntInfoHash.Add(objEvnt.Item("ContentLanguage"), "ContentLanguage")
            EvntInfoHash.Add(objEvnt.Item("QLink"), "QLink")
            EvntInfoHash.Add(objEvnt.Item("UseQLink"), "UseQLink")
            EvntInfoHash.Add(objEvnt.Item("LaunchNewBrowser"), "LaunchNewBrowser")


            EvntInfoHash.Add(objEvnt.Item("RecursionID"), "RecursionID")
            EvntInfoHash.Add(objEvnt.Item("RecursionTypeInt"), "RecursionTypeInt")
            EvntInfoHash.Add(objEvnt.Item("RecursionType"), "RecursionType")
            EvntInfoHash.Add(objEvnt.Item("EventTypes"), "EventTypes")

            EvntInfoHash.Add(objEvnt.Item("ReqEvType"), "ReqEvType")
            EvntInfoHash.Add(objEvnt.Item("AvailEvType"), "AvailEvType")
            EvntInfoHash.Add(objEvnt.Item("FolderID"), "FolderID")
            EvntInfoHash.Add(objEvnt.Item("LongDescription"), "LongDescription")
        Catch ex As Exception
            ' Only the message is carried over, with a method tag appended; the original exception
            ' is not attached.
            Throw New Exception(ex.Message & "[CalendarAPI->GetEventById]")
        Finally
            dataObj = Nothing
        End Try
        Return EvntInfoHash
    End Function

    ''' <summary>
    ''' Passes the range straight to the data layer and returns its collection as is; errors are
    ''' rethrown with a method tag.
    ''' </summary>
    Public Function GetAllEventsForDateRange(ByVal calendarID As Long, ByVal startDate As DateTime, ByVal endDate As DateTime) As Collection
        Dim events = New Collection
        Try
            Dim dataObj = New EkModuleRW(m_RequestInfo)
            events = dataObj.GetAllEventsForDateRange(calendarID, startDate, endDate)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[CalendarEventAPI->GetAllEventsForDateRange]")
        End Try
        Return events
    End Function

    ''' <summary>
    ''' Returns the associated IDs through the ByRef InpIDString, and returns True on success.
    ''' </summary>
    Public Function GetAssociatedByRecursionID(ByRef InpIDString As String, ByVal InpRecursionID As Long) As Boolean
        Dim dataObj As EkModuleRW
        Dim ReturnValue As String
        Try
            dataObj = New EkModuleRW(m_RequestInfo)
            ReturnValue = dataObj.GetAssociatedByRecursionID(InpRecursionID)
            InpIDString = ReturnValue
            Return True
        Catch ex As Exception
            ' If ThrowException returns instead of throwing, the function ends without a Return
            ' and so yields False, the Boolean default.
            Call EkException.ThrowException(ex)
        Finally
            dataObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes the comma-separated date list for a series and writes its first entry to inpStartDate
    ''' and its last to inpEndDate.
    ''' </summary>
    Public Function GetDatesByRecursionID(ByRef inpStartDate As Date, ByRef inpEndDate As Date, ByVal inpRecursionID As Long) As Boolean
        Dim dataObj As EkModuleRW
        Dim ReturnValue As String
        Dim strOutp
        Try
            dataObj = New EkModuleRW(m_RequestInfo)
            ReturnValue = dataObj.GetDatesForRecursionID(inpRecursionID)
            ' An empty list leaves both ByRef dates untouched and returns False, so callers must
            ' check the result before using them.
            If (ReturnValue = "") Then
                Return False
            Else
                strOutp = Split(ReturnValue, ",")
                inpStartDate = EkFunctions.ReadDbDate(strOutp(0))
                ' UBound picks the last element. With "a,b,c" the end date comes from "c"; with a
                ' single entry, start and end are the same date.
                inpEndDate = EkFunctions.ReadDbDate(strOutp(UBound(strOutp, 1)))
                Return True
            End If
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        Finally
            dataObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' CalInfo is late-bound and must expose CalendarID, Year, Month and Day through Item.
    ''' </summary>
    Public Function GetAllEventsForTheDay(ByVal CalInfo) As Object
        Dim EvntInfoCColl As New Collection 'This calendar's events (highest level collection)

        Dim CalMonCollection As New Collection
        Dim dataObjTmp As EkModuleRW

        Dim EvntID As Long
        Dim DayInc As Integer
        Dim objDay As Collection
        Dim objMon As Collection


        Try

            ' Only calendar, year and month go into the request, so the data layer returns the
            ' whole month; Day is used below as a filter.
            CalMonCollection.Add(CalInfo.Item("CalendarID"), "CalendarID")
            CalMonCollection.Add(CalInfo.Item("Year"), "Year")
            CalMonCollection.Add(CalInfo.Item("Month"), "Month")
            DayInc = CalInfo.Item("Day")
            dataObjTmp = New EkModuleRW(m_RequestInfo)
            objMon = dataObjTmp.GetAllEventsForTheMonth(CalMonCollection, False)
            If (objMon.Count <> 0) Then
                For Each objDay In objMon
                    ' Each month entry is expected to be a Collection with a "Day" key. CInt makes
                    ' the comparison numeric, even if the stored day is text.
                    If (CInt(objDay.Item("Day")) = DayInc) Then
                        EvntID = objDay.Item("EventID")
                        EvntInfoCColl.Add(objDay)
                    End If
                Next
            End If

            ' The return value keeps its reference to the collection, so setting EvntInfoCColl to
            ' Nothing in Finally does not empty the result.
            GetAllEventsForTheDay = EvntInfoCColl 'Return value
        Catch ex As Exception
            GetAllEventsForTheDay = Nothing
            Call EkException.ThrowException(ex)
        Finally
            dataObjTmp = Nothing
            CalMonCollection = Nothing
            objDay = Nothing
            objMon = Nothing
            EvntInfoCColl = Nothing
        End Try

    End Function

    Public Function GetAllEventsForTheMonth(ByVal CalInfo) As Object
        Dim CalMonCollection As New Collection
        Dim dataObj As EkModuleRW
        Dim List As Collection
        ' Starts as Nothing, so if the exception handler returns instead of throwing, the caller
        ' receives Nothing.
        GetAllEventsForTheMonth = Nothing

        Try
            CalMonCollection.Add(CalInfo.Item("CalendarID"), "CalendarID")
            CalMonCollection.Add(CalInfo.Item("Year"), "Year")
            CalMonCollection.Add(CalInfo.Item("Month"), "Month")
            dataObj = New EkModuleRW(m_RequestInfo)
            List = dataObj.GetAllEventsForTheMonth(CalMonCollection, False)
            GetAllEventsForTheMonth = List
        Catch ex As Exception
            Call EkException.ThrowException(ex)
        Finally
            ' Clearing the local List does not affect the value already assigned to the function
            ' result.
            List = Nothing
            dataObj = Nothing
            CalMonCollection = Nothing
        End Try

    End Function

End Class
