' Builds per-day HTML snippets for a month view of a calendar and saves edits to a single calendar
' event, passing data access to EkModuleRW in both cases. The month method copies five calendar
' settings into an input collection and fetches the month's event records. It then walks days 1 to
' 31, filtering each day's records by event type and joining titles, links, location, times and
' type names into one string per day. The update method first moves a midnight end time to 23:55,
' then validates the event and checks edit rights or the calendar admin role. Only then does it
' copy the caller's name and the event fields into the collection passed to the data layer.
Option Strict Off
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Application.EkApplication
Imports Jallavik.Cms.EkEnumeration

Partial Public Class EkModule

#Region "EKCalendar"

    ''' <summary>
    ''' Returns a Collection keyed "Day_1" to "Day_31". Each entry is a Collection holding the
    ''' joined markup under "Event" and a Boolean under "EventExist". When an exception occurs,
    ''' Retdata is set to False and the exception goes to EkException.ThrowException.
    ''' </summary>
    Public Function GetAllEventsForTheMonthDisplay(ByVal CalInfo As Object)
        Dim Inp As New Collection
        Dim Events As Collection
        Dim CalUserUtil As EkModuleRW
        Dim singlerec As Collection
        Dim allEventTypes As Boolean
        Dim result As String
        Dim dayevent As Collection
        Dim evExist As Boolean
        Dim Retdata As Object
        Dim indexDay As Long
        Dim keyName As String
        Dim eventString As String
        Dim indexCollection As New Microsoft.VisualBasic.Collection
        Dim key As String
        ' processTimeDisplay fills these slots. Slots 1 to 3 are joined as "1:2 3", and slot 4 is
        ' put before that string when an end time falls on a later date.
        Dim timeDisplay(4) As String
        Dim curTime As Object
        Dim anEvType As Collection

        Try

            Inp.Add(CalInfo("CalendarID"), "CalendarID")
            Inp.Add(CalInfo("Year"), "Year")
            Inp.Add(CalInfo("Month"), "Month")
            Inp.Add(CalInfo("EventTypeID"), "EventTypeID")
            Inp.Add(CalInfo("CalShowET"), "CalShowET")
            CalUserUtil = New EkModuleRW(m_RequestInfo)
            Events = CalUserUtil.GetAllEventsForTheMonth(Inp, True)

            ' The loop always runs to 31, whatever the month's length, so days past the month's
            ' end still get an entry with an empty string and False.
            For indexDay = 1 To 31

                dayevent = New Collection
                evExist = False
                eventString = ""

                ' The whole event list is scanned again for each day. The early exit below expects
                ' Events to be sorted by ascending Day: the first record for a later day ends the
                ' scan for the current day.
                For Each singlerec In Events
                    If CLng(singlerec("Day")) > indexDay Then
                        Exit For
                    End If
                    If CLng(singlerec("Day")) = indexDay Then
                        ' This is set as soon as a record falls on the day, before the type filter
                        ' runs. A day whose only events are filtered out therefore has EventExist
                        ' True and an empty Event string.
                        evExist = True
                        allEventTypes = True
                        ' An EventTypeID of 0 means no filter. Otherwise a record is shown only if
                        ' AvailEvType is true and one of its EventTypes has the requested ID. For
                        ' example, with filter 5, a record with types {3, 5} is shown and one with
                        ' only {3} is skipped.
                        If Inp("EventTypeID") = 0 Then
                            allEventTypes = True
                        Else
                            allEventTypes = False
                            If CBool(singlerec("AvailEvType")) And Not singlerec("EventTypes") Is Nothing Then
                                If singlerec("EventTypes").Count > 0 Then
                                    For Each anEvType In singlerec("EventTypes")
                                        If anEvType("EventTypeID") = Inp("EventTypeID") Then
                                            allEventTypes = True
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        If allEventTypes Then
                            If singlerec("UseQlink") Then
                                ' A Qlink that does not begin with "/" is treated as external and
                                ' gets an http scheme in front. A Qlink that begins with "/" is
                                ' used as a site-relative href as given.
                                If (Left(CStr(LCase(singlerec("Qlink"))), 1) <> "/") Then
                                    result = "<a href="" http://" & EncodeHtmlText(singlerec("Qlink")) & """"
                                    If singlerec("LaunchNewBrowser") Then
                                        result = result & " target =""_blank"" "
                                    End If
                                    result = result & " >" & "<span class=""ekeventtitle"">" & EncodeHtmlText(singlerec("EventTitle")) & "</span>" & "</a>"
                                Else
                                    result = "<a href=""" & EncodeHtmlText(singlerec("Qlink")) & """"
                                    If singlerec("LaunchNewBrowser") Then
                                        result = result & " target =""_blank"" "
                                    End If
                                    result = result & " >" & "<span class=""ekeventtitle"">" & EncodeHtmlText(singlerec("EventTitle")) & "</span>" & "</a>"

                                End If
                            Else
                                result = "<span class=""ekeventtitle"">" & EncodeHtmlText(singlerec("EventTitle")) & "</span>"
                            End If
                            eventString = eventString & "<br>" & result & "</br>"
                            ' Len returns a number, and with Option Strict Off any non-zero length
                            ' counts as True, so empty locations add nothing.
                            If Len(singlerec("EventLocation")) Then
                                eventString = eventString & "<span class=""ekeventlocationlabel"">" & "&nbsp;" & singlerec("LocationLabel") & "</span>" & "  " & "<span class=""ekeventlocaton"">" & EncodeHtmlText(singlerec("EventLocation")) & "</span></br>"
                            End If
                            If singlerec("ShowStartTime") Then
                                curTime = TimeValue(singlerec("StartTime"))
                                ' When processTimeDisplay returns False, the joined slot values
                                ' replace the raw TimeValue. When it returns True, curTime stays
                                ' as the plain time value.
                                If Not processTimeDisplay(timeDisplay, curTime, False) Then
                                    curTime = timeDisplay(1) & ":" & timeDisplay(2) & " " & timeDisplay(3)
                                End If
                                eventString = eventString & "<span class=""ekeventstartlabel"">" & "&nbsp;" & singlerec("StartLabel") & "</span>" & " " & "<span class=""ekEventTime"">" & curTime & "</span><br>"
                            End If
                            If singlerec("ShowEndTime") Then
                                If Len(singlerec("EndTime")) Then
                                    ' If the start and end share the same calendar date, only the
                                    ' end's time of day is shown. Otherwise DisplayEndTime is
                                    ' formatted with True, and the slot 4 date part is put before
                                    ' the time.
                                    If Year(singlerec("StartTime")) = Year(singlerec("EndTime")) And Month(singlerec("StartTime")) = Month(singlerec("EndTime")) And Day(singlerec("StartTime")) = Day(singlerec("EndTime")) Then
                                        keyName = TimeValue(singlerec("EndTime"))
                                        If Not processTimeDisplay(timeDisplay, keyName, False) Then
                                            keyName = timeDisplay(1) & ":" & timeDisplay(2) & " " & timeDisplay(3)
                                        End If
                                    Else
                                        keyName = singlerec("DisplayEndTime")
                                        If Not processTimeDisplay(timeDisplay, keyName, True) Then
                                            keyName = timeDisplay(4) & " " & timeDisplay(1) & ":" & timeDisplay(2) & " " & timeDisplay(3)
                                        End If
                                    End If
                                    eventString = eventString & "<span class=""ekeventendlabel"">" & "&nbsp;" & singlerec("EndLabel") & "</span>" & " " & "<span class=""ekEventTime"">" & keyName & "</span><br>"
                                End If
                            End If
                            ' Type names are listed only when the record has types available and
                            ' the caller set CalShowET. This is separate from the EventTypeID
                            ' filter above.
                            If CBool(singlerec("AvailEvType")) And CBool(Inp("CalShowET")) Then
                                If Not singlerec("EventTypes") Is Nothing Then
                                    If singlerec("EventTypes").Count > 0 Then
                                        If Trim(singlerec("EventTypeLabel")) <> "" Then
                                            eventString = eventString & "<span class=""ekEventTypeLabel"">" & "&nbsp;" & "<b>" & singlerec("EventTypeLabel") & "</b>"
                                        End If
                                        For Each anEvType In singlerec("EventTypes")
                                            eventString = eventString & "&nbsp;" & EncodeHtmlText(anEvType("EventTypeName")) & "<br>"
                                        Next
                                        eventString = eventString & "</span>"
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' The key "Event" holds the joined markup for the day, and "EventExist" records
                ' whether any record matched the day.
                dayevent.Add(eventString, "Event")
                dayevent.Add(evExist, "EventExist")
                key = "Day_" & CStr(indexDay)
                indexCollection.Add(dayevent, key)
                dayevent = Nothing
            Next
            Retdata = indexCollection
        Catch ex As Exception
            Retdata = False
            EkException.ThrowException(ex)
        Finally
            Inp = Nothing
            CalUserUtil = Nothing
            Events = Nothing
            indexCollection = Nothing
            dayevent = Nothing
            singlerec = Nothing
            curTime = Nothing
        End Try
        Return Retdata
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string, so missing fields encode to "" and
    ''' never raise an error.
    ''' </summary>
    Private Shared Function EncodeHtmlText(ByVal value As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Returns the data layer's result. Any failure in validation, permission checking or saving
    ''' comes back as a new Exception whose message starts with "EkModule-&gt;UpdateCalendarEvent:
    ''' ".
    ''' </summary>
    Public Function UpdateCalendarEvent(ByVal EvtDict As Collection) As Boolean
        Dim inpCollection As New Collection
        Dim retData As Boolean
        Dim CalUserUtil As EkModuleRW
        Dim UserInfo As Collection
        Dim uid As Long
        Dim UserUtil As EkUserRW
        Dim EndTime As DateTime = New DateTime

        uid = m_RequestInfo.CallerId
        Try
            EndTime = Convert.ToDateTime(EvtDict("EndTime"))
            ' An end time of exactly midnight becomes 23:55 on the same date. The date part is the
            ' text before the first space of the "g" format, so this depends on the current
            ' culture putting the date first.
            If (EndTime.ToString("HH:mm").Trim() = "00:00") Then
                EndTime = Convert.ToDateTime(EndTime.ToString("g").Substring(0, EndTime.ToString("g").IndexOf(" ")) & " 23:55")
                ' A VB Collection item cannot be replaced in place, so the old key is removed and
                ' added again with the adjusted value.
                EvtDict.Remove("EndTime")
                EvtDict.Add(EndTime, "EndTime")
            End If

            ' Validation runs before the permission check, so invalid input fails with a
            ' validation error even for users who may not edit the event.
            Me.ValidateCalendarEvent(EvtDict)
            ' The caller may edit if they hold Edit permission on this EventID or pass the
            ' calendar admin role check. Failing both throws, and the Catch below wraps the
            ' message.
            If Not DoesUserHavePermissions(CType(EvtDict("EventID"), Long), "Edit", m_RequestInfo.CallerId) AndAlso Not pIsARoleMember_CalendarAdmin(0) Then
                Throw New Exception("The current user does not have permissions for this request")
            End If
            CalUserUtil = New EkModuleRW(m_RequestInfo)
            UserUtil = New EkUserRW(m_RequestInfo)
            ' The author name fields come from the current caller's user record, not from EvtDict,
            ' so whoever saves the event is sent as its author.
            UserInfo = UserUtil.GetUserByID(uid, False, False)
            inpCollection.Add(UserInfo("LastName"), "AuthorsLastName")
            inpCollection.Add(UserInfo("FirstName"), "AuthorsFirstName")
            inpCollection.Add(EvtDict("EventID"), "EventID")
            inpCollection.Add(EvtDict("EventTitle"), "EventTitle")
            inpCollection.Add(EvtDict("EventLocation"), "EventLocation")
            inpCollection.Add(EvtDict("Year"), "Year")
            inpCollection.Add(EvtDict("Month"), "Month")
            inpCollection.Add(EvtDict("Day"), "Day")
            inpCollection.Add(EvtDict("StartTime"), "StartTime")
            inpCollection.Add(EvtDict("ShowStartTime"), "ShowStartTime")
            inpCollection.Add(EvtDict("EndTime"), "EndTime")
            inpCollection.Add(EvtDict("ShowEndTime"), "ShowEndTime")
            inpCollection.Add(EvtDict("ContentID"), "ContentID")
            inpCollection.Add(EvtDict("UseQLink"), "UseQLink")
            inpCollection.Add(EvtDict("LaunchNewBrowser"), "LaunchNewBrowser")
            ' QLink is passed through processHyperlink before it is stored.
            inpCollection.Add(Me.processHyperlink(CType(EvtDict("QLink"), String)), "QLink")
            inpCollection.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")
            ' LongDescription is optional in EvtDict and defaults to an empty string, so the data
            ' layer always receives that key.
            If EkFunctions.DoesKeyExist(EvtDict, "LongDescription") Then
                inpCollection.Add(EvtDict("LongDescription"), "LongDescription")
            Else
                inpCollection.Add("", "LongDescription")
            End If

            retData = CalUserUtil.UpdateCalendarEvent(inpCollection)
        Catch ex As Exception
            ' Only the original message is kept; the original exception's type and stack trace are
            ' not attached to the new exception.
            Throw New Exception("EkModule->UpdateCalendarEvent: " & ex.Message)
        Finally
            CalUserUtil = Nothing
            UserInfo = Nothing
            inpCollection = Nothing
        End Try
        Return retData
    End Function

#End Region

End Class
