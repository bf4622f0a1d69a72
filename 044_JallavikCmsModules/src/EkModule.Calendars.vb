' Calendar operations on the EkModule class: creating and updating calendar records, and reading
' them back with folder details added. Each method builds a fresh EkModuleRW from the shared
' m_RequestInfo. The two write paths first scan every existing calendar through
' GetAllCalendarsInfo, comparing titles only within m_RequestInfo.ContentLanguage. The add path
' renames a clashing title by appending a counter, while the update path refuses a clash. Both
' copy the caller's keyed collection into a new one with a fixed key set and defaults for three
' optional keys, and the read paths enrich each returned collection in place with FolderID and
' FolderPath.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Content

Partial Public Class EkModule

    ''' <summary>
    ''' Returns whatever EkModuleRW.AddNewCalendar returns for the rebuilt collection. calObj is
    ''' read by string keys, and every key read below except the three optional ones is expected to
    ''' be present.
    ''' </summary>
    Public Function AddNewCalendar(ByVal calObj As Object) As Long
        Dim iMod As EkModuleRW
        Dim caller As Long = 0
        iMod = New EkModuleRW(m_RequestInfo)
        Dim tmpInt As Integer
        ' The suffix counter starts at 1, so the first clash with a bare title yields "(2)".
        Dim tmpLong As Long = 1
        caller = m_RequestInfo.CallerId
        Dim calcol As Collection
        Dim tcol As Collection
        Try
            Dim tid As Long = 0
            Dim ctitle As String
            Dim newctitle As String
            Dim ftitle As String
            Dim thingys As System.Collections.IEnumerable
            Dim calobig As Collection
            newctitle = calObj("CalendarTitle")
            ftitle = newctitle
            ' Splits a trailing counter off the title. For "Events(3)", ftitle becomes "Events"
            ' and tmpLong becomes 3; for "Team (3)", ftitle keeps its trailing space as "Team ". A
            ' "(" at index 0, or no ")" after it, leaves the whole title as the base. The text
            ' between the parentheses is converted to Long implicitly, so non-numeric text such as
            ' "Events(x)" raises and the add fails.
            If newctitle.Length > 0 Then
                tmpInt = newctitle.IndexOf("(")
                If tmpInt > 0 Then
                    tid = newctitle.IndexOf(")")
                    If tid > tmpInt Then
                        tmpLong = newctitle.Substring(tmpInt + 1, tid - tmpInt - 1)
                        ftitle = newctitle.Substring(0, tmpInt)
                    End If
                End If
            End If
            calcol = iMod.GetAllCalendarsInfo("", True)
            If calcol.Count <> 0 Then
                Dim bumped As Boolean
                ' Full passes repeat until one finds no clash, so a bump that lands on a title
                ' matching an already-visited calendar is still caught. For example, with "Events"
                ' and "Events(2)" already present in the current language, a new "Events" is
                ' bumped to "Events(2)" and then to "Events(3)", and a clean pass ends the loop.
                ' The comparison ignores case, and calendars in other content languages never
                ' count.
                Do
                bumped = False
                For Each thingys In calcol
                    calobig = thingys
                    ctitle = calobig("CalendarTitle")
                    If ctitle.ToLower = newctitle.ToLower And m_RequestInfo.ContentLanguage = CInt(calobig("ContentLanguage")) Then
                        tmpLong = tmpLong + 1
                        newctitle = ftitle & "(" & tmpLong & ")"
                        bumped = True
                    End If
                Next
                Loop While bumped
            End If
            calobig = Nothing
            ' Only these keys reach the data layer, whatever else calObj holds, and the title here
            ' is the possibly renamed one.
            tcol = New Collection
            tcol.Add(calObj("CalendarID"), "CalendarID")

            tcol.Add(newctitle, "CalendarTitle")
            tcol.Add(calObj("CalendarDescription"), "CalendarDescription")
            tcol.Add(calObj("ShowWeekEnd"), "ShowWeekEnd")
            tcol.Add(calObj("RootFolderID"), "RootFolderID")
            tcol.Add(calObj("TableHeight"), "TableHeight")
            tcol.Add(calObj("TableWidth"), "TableWidth")
            tcol.Add(calObj("LocationLabel"), "LocationLabel")
            tcol.Add(calObj("StartLabel"), "StartLabel")
            tcol.Add(calObj("EndLabel"), "EndLabel")
            tcol.Add(calObj("ForwardOnly"), "ForwardOnly")
            tcol.Add(calObj("AvailEvType"), "AvailEvType")
            tcol.Add(calObj("ReqEvType"), "ReqEvType")
            tcol.Add(calObj("EventTypeLabel"), "EventTypeLabel")
            ' The three trailing keys are optional: a missing LongDescriptionAvail defaults to 0,
            ' and a missing EvTypeInstruct or EvTypeShowall defaults to an empty string.
            If EkFunctions.DoesKeyExist(calObj, "LongDescriptionAvail") Then
                tcol.Add(calObj("LongDescriptionAvail"), "LongDescriptionAvail")
            Else
                tcol.Add(0, "LongDescriptionAvail")
            End If
            If EkFunctions.DoesKeyExist(calObj, "EvTypeInstruct") Then
                tcol.Add(calObj("EvTypeInstruct"), "EvTypeInstruct")
            Else
                tcol.Add("", "EvTypeInstruct")
            End If
            If EkFunctions.DoesKeyExist(calObj, "EvTypeShowall") Then
                tcol.Add(calObj("EvTypeShowall"), "EvTypeShowall")
            Else
                tcol.Add("", "EvTypeShowall")
            End If

            tid = iMod.AddNewCalendar(tcol)
            Return tid
        Catch ex As Exception
            ' Any failure, including the title parse, is rethrown as a new exception whose message
            ' is prefixed with the method name.
            Throw New Exception("EkModule->AddNewCalendar: " & ex.Message)
        Finally
            calcol = Nothing
            tcol = Nothing
            iMod = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rejects a title clash, then writes the calendar through UpdateCalendarById and returns its
    ''' result.
    ''' </summary>
    Public Function UpdateCalendarInfo(ByVal calObj As Collection) As Long
        Dim caller As Long = 0
        caller = m_RequestInfo.CallerId
        Dim iMod As EkModuleRW
        Dim calcol As Collection
        Dim calobig As Collection
        Dim tcol As Collection
        Try
            Dim tid As Long = 0
            Dim ftitle As String
            iMod = New EkModuleRW(m_RequestInfo)
            ftitle = calObj("CalendarTitle")
            ' FolderID, not RootFolderID, is what gets sent under RootFolderID below, so a caller
            ' supplying both has FolderID win. This copy supplies the fallback, and the caller's
            ' collection keeps the added key afterwards.
            If Not (EkFunctions.DoesKeyExist(calObj, "FolderID")) Then
                Dim tfolid As Long
                tfolid = calObj("RootFolderID")
                calObj.Add(tfolid, "FolderID")
            End If
            'Check for existing title. Do not Update if exist
            calcol = iMod.GetAllCalendarsInfo("", True)
            If calcol.Count <> 0 Then
                Dim thingy As IEnumerable
                For Each thingy In calcol
                    calobig = thingy
                    ftitle = calobig("CalendarTitle")
                    ' Unlike the add path, this check is case-sensitive. Like it, only
                    ' calendars in the current content language count. A matching title is
                    ' allowed only when it belongs to the calendar being updated.
                    If CStr(calobig("CalendarTitle")) = CStr(calObj("CalendarTitle")) And m_RequestInfo.ContentLanguage = CInt(calobig("ContentLanguage")) Then
                        If CLng(calobig("CalendarID")) <> CLng(calObj("CalendarID")) Then
                            ' The Catch below wraps this message, so callers see it prefixed with
                            ' "EkModule->UpdateCalendarInfo: ".
                            Throw New Exception("Calendar Title already exist. Please choose a different title")
                        End If
                    End If
                Next
            End If
            ' Uses the same fixed key set and defaults as the add path, except that RootFolderID
            ' is fed from FolderID.
            tcol = New Collection
            tcol.Add(calObj("CalendarID"), "CalendarID")
            tcol.Add(calObj("CalendarTitle"), "CalendarTitle")
            tcol.Add(calObj("CalendarDescription"), "CalendarDescription")
            tcol.Add(calObj("FolderID"), "RootFolderID")
            tcol.Add(calObj("ShowWeekEnd"), "ShowWeekEnd")
            tcol.Add(calObj("TableHeight"), "TableHeight")
            tcol.Add(calObj("TableWidth"), "TableWidth")
            tcol.Add(calObj("LocationLabel"), "LocationLabel")
            tcol.Add(calObj("StartLabel"), "StartLabel")
            tcol.Add(calObj("EndLabel"), "EndLabel")
            tcol.Add(calObj("ForwardOnly"), "ForwardOnly")
            tcol.Add(calObj("AvailEvType"), "AvailEvType")
            tcol.Add(calObj("ReqEvType"), "ReqEvType")
            tcol.Add(calObj("EventTypeLabel"), "EventTypeLabel")
            If EkFunctions.DoesKeyExist(calObj, "LongDescriptionAvail") Then
                tcol.Add(calObj("LongDescriptionAvail"), "LongDescriptionAvail")
            Else
                tcol.Add(0, "LongDescriptionAvail")
            End If
            If EkFunctions.DoesKeyExist(calObj, "EvTypeInstruct") Then
                tcol.Add(calObj("EvTypeInstruct"), "EvTypeInstruct")
            Else
                tcol.Add("", "EvTypeInstruct")
            End If

            If EkFunctions.DoesKeyExist(calObj, "EvTypeShowall") Then
                tcol.Add(calObj("EvTypeShowall"), "EvTypeShowall")
            Else
                tcol.Add("", "EvTypeShowall")
            End If
            tid = iMod.UpdateCalendarById(tcol)
            Return tid
        Catch ex As Exception
            Throw New Exception("EkModule->UpdateCalendarInfo: " & ex.Message)
        Finally
            calcol = Nothing
            calobig = Nothing
            iMod = Nothing
            tcol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every calendar from GetAllCalendarsInfo. Each row's collection gains a FolderID copy
    ''' of RootFolderID and a FolderPath from EkContent.GetFolderPath. Rows are changed in place, so
    ''' the returned outer collection carries the additions.
    ''' </summary>
    Public Function GetAllCalendarInfo() As Collection
        Dim iMod As EkModuleRW
        Dim [cObj] As EkContent
        Dim cattrib As String = ""
        Dim cCol As Collection
        Dim calCol As Collection
        Dim thingy As IEnumerable
        Try
            iMod = New EkModuleRW(m_RequestInfo)
            [cObj] = New EkContent(m_RequestInfo)
            calCol = iMod.GetAllCalendarsInfo("calendar_id", False)
            For Each thingy In calCol
                cCol = thingy
                ' Collection.Add raises on a key the row already has, so a row that already held
                ' FolderID or FolderPath would make the whole call fail.
                cCol.Add(cCol("RootFolderID"), "FolderID")
                cattrib = [cObj].GetFolderPath(cCol("RootFolderID"))
                cCol.Add(cattrib, "FolderPath")
            Next
            ' The return value is captured before Finally runs, so clearing calCol there does not
            ' change what the caller receives.
            Return calCol
        Catch ex As Exception
            Throw New Exception("EkModule->GetAllCalendarInfo: " & ex.Message)
        Finally
            cattrib = Nothing
            [cObj] = Nothing
            iMod = Nothing
            calCol = Nothing
            cCol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one calendar by ID with the same FolderID and FolderPath additions as
    ''' GetAllCalendarInfo, plus AvailLangs, the string from GetCalendarLangsByCalID.
    ''' </summary>
    Public Function GetCalendarById(ByVal cID As Long) As Collection
        Dim iMod As EkModuleRW
        Dim [cObj] As EkContent
        Dim cCol As Collection
        Dim cattrib As String = ""
        Dim availLangs As String

        Try
            iMod = New EkModuleRW(m_RequestInfo)
            cCol = iMod.GetCalendarById(cID, True)
            cCol.Add(cCol("RootFolderID"), "FolderID")
            [cObj] = New EkContent(m_RequestInfo)
            cattrib = [cObj].GetFolderPath(cCol("RootFolderID"))
            cCol.Add(cattrib, "FolderPath")

            availLangs = iMod.GetCalendarLangsByCalID(cID)
            cCol.Add(availLangs, "AvailLangs")
            Return cCol
        Catch ex As Exception
            ' Errors are not wrapped with a prefix here. The result is set to Nothing first, so if
            ' control ever returns from EkException.ThrowException, the method yields Nothing.
            GetCalendarById = Nothing
            EkException.ThrowException(ex)
        Finally
            iMod = Nothing
            [cObj] = Nothing
            cCol = Nothing
            cattrib = Nothing
        End Try
    End Function

End Class
