' Reads, saves and deletes calendar definitions through the module reference, mapping each row
' collection's keyed columns onto CalendarData objects, and builds folder trees with path names
' from nested folder collections. The constructor sets the request information and the client date
' format from the content language before any other method runs. Language ids stored as
' comma-separated text are resolved through a site reference. Read and save failures are rethrown
' as new exceptions prefixed with the method name, while deletion reports failure as False
' instead.
Imports System.Globalization

Public Class CalendarAPI
    Inherits CommonApi

    ''' <summary>
    ''' Used only to look up LanguageData for the ids in an available-language list.
    ''' </summary>
    Private m_siteRef As New SiteAPI()
    Private m_RequestInfo As Common.EkRequestInformation
    Private m_objModule As Modules.EkModule
    ''' <summary>
    ''' The server format comes from the current thread culture. The client format comes from the
    ''' request's content language and is set once in the constructor.
    ''' </summary>
    Private m_ServerDateFormatter As DateTimeFormatInfo
    Private m_ClientDateFormatter As DateTimeFormatInfo

    Public Enum LongDescriptionSelect
        None = 0
        TextOnly
        RichText
    End Enum

#Region "Calendar Functions"

    ''' <summary>
    ''' The request information is kept because LoadCalendar copies its ContentLanguage into the
    ''' result.
    ''' </summary>
    Sub New(ByVal RequestInfo As Common.EkRequestInformation)
        m_RequestInfo = RequestInfo
        m_ServerDateFormatter = DateTimeFormatInfo.CurrentInfo
        Dim cultureInfo As CultureInfo
        ' If the content language id does not make a valid culture, a fixed fallback culture id is
        ' used instead of failing construction.
        Try
            cultureInfo = New CultureInfo(m_RequestInfo.ContentLanguage, False)
        Catch
            cultureInfo = New CultureInfo(&H409, False)
        End Try
        m_ClientDateFormatter = cultureInfo.DateTimeFormat
        m_objModule = Me.EkModuleRef
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty array, when the module reports no calendars. Otherwise it
    ''' returns one CalendarData per row, in the order the module gives.
    ''' </summary>
    Public Function LoadAllCalendars() As CalendarData()
        Try
            Dim iCalendarCount As Integer
            Dim calendars As New Collection
            Dim calendarRow As New Collection
            Dim oCalendarItem As New CalendarData
            Dim arCalendarData() As CalendarData = Nothing

            calendars = MyBase.EkModuleRef.GetAllCalendarInfo
            If calendars.Count > 0 Then
                ReDim arCalendarData(calendars.Count - 1)
                ' The row collection is 1-based and the result array is 0-based, hence the minus
                ' one in both the ReDim and the store. Three rows fill indexes 0 to 2.
                For iCalendarCount = 1 To calendars.Count
                    ' A fresh object is needed for each row. Reusing one would leave every array
                    ' slot pointing at the last row.
                    oCalendarItem = New CalendarData
                    oCalendarItem.CalendarID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(calendars(iCalendarCount)("CalendarID"))
                    oCalendarItem.ContentLanguage = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(calendars(iCalendarCount)("ContentLanguage"))
                    oCalendarItem.CalendarTitle = Convert.ToString(calendars(iCalendarCount)("CalendarTitle"))
                    oCalendarItem.CalendarDescription = Convert.ToString(calendars(iCalendarCount)("CalendarDescription"))
                    oCalendarItem.ShowWeekend = Jallavik.Cms.Common.EkFunctions.ReadDbBool(calendars(iCalendarCount)("ShowWeekEnd"))
                    oCalendarItem.RootFolderID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(calendars(iCalendarCount)("RootFolderID"))
                    oCalendarItem.TableHeight = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(calendars(iCalendarCount)("TableHeight"))
                    oCalendarItem.TableWidth = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(calendars(iCalendarCount)("TableWidth"))
                    oCalendarItem.LocationLabel = Convert.ToString(calendars(iCalendarCount)("LocationLabel"))
                    ' This row set is read with start_label and end_label keys, unlike the
                    ' StartLabel and EndLabel keys that LoadCalendar reads.
                    oCalendarItem.StartLabel = Convert.ToString(calendars(iCalendarCount)("start_label"))
                    oCalendarItem.EndLabel = Convert.ToString(calendars(iCalendarCount)("end_label"))
                    oCalendarItem.ForwardOnly = Convert.ToBoolean(calendars(iCalendarCount)("ForwardOnly"))
                    oCalendarItem.EventTypeAvailable = Convert.ToBoolean(calendars(iCalendarCount)("AvailEvType"))
                    oCalendarItem.EventTypeRequired = Convert.ToBoolean(calendars(iCalendarCount)("ReqEvType"))
                    oCalendarItem.EventTypeLabel = Convert.ToString(calendars(iCalendarCount)("EventTypeLabel"))
                    ' Both RootFolderID and FolderID are read into RootFolderID. The FolderID
                    ' value, assigned last, is the one the item keeps.
                    oCalendarItem.RootFolderID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(calendars(iCalendarCount)("FolderID"))
                    arCalendarData(iCalendarCount - 1) = oCalendarItem
                Next
            End If
            Return arCalendarData
        Catch ex As Exception
            Throw (New Exception("CalendarAPI->LoadCalendars: " & ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' When no row is found, returns a new, unpopulated CalendarData rather than Nothing.
    ''' </summary>
    Public Function LoadCalendar(ByVal CalendarID As Long) As CalendarData
        Try
            Dim oCalendarData As CalendarData
            oCalendarData = New CalendarData
            Dim calendar As New Collection
            calendar = EkModuleRef.GetCalendarById(CalendarID)
            If calendar.Count > 0 Then
                oCalendarData.CalendarID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(calendar("CalendarID"))
                ' The language comes from the current request, not from the stored row.
                oCalendarData.ContentLanguage = m_RequestInfo.ContentLanguage
                oCalendarData.CalendarTitle = Convert.ToString(calendar("CalendarTitle"))
                oCalendarData.CalendarDescription = Convert.ToString(calendar("CalendarDescription"))
                oCalendarData.ShowWeekend = Jallavik.Cms.Common.EkFunctions.ReadDbBool(calendar("ShowWeekEnd"))
                oCalendarData.RootFolderID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(calendar("RootFolderID"))
                oCalendarData.TableHeight = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(calendar("TableHeight"))
                oCalendarData.TableWidth = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(calendar("TableWidth"))
                oCalendarData.LocationLabel = Convert.ToString(calendar("LocationLabel"))
                oCalendarData.StartLabel = Convert.ToString(calendar("StartLabel"))
                oCalendarData.EndLabel = Convert.ToString(calendar("EndLabel"))
                oCalendarData.ForwardOnly = Convert.ToBoolean(calendar("ForwardOnly"))
                oCalendarData.EventTypeAvailable = Convert.ToBoolean(calendar("AvailEvType"))
                oCalendarData.EventTypeRequired = Convert.ToBoolean(calendar("ReqEvType"))
                oCalendarData.EventTypeLabel = Convert.ToString(calendar("EventTypeLabel"))
                oCalendarData.RootFolderID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(calendar("FolderID"))
                oCalendarData.RootFolderPath = Convert.ToString(calendar("FolderPath"))
                oCalendarData.EventTypeInstructions = Convert.ToString(calendar("EvTypeInstruct"))
                oCalendarData.ShowAllEventTypes = Convert.ToString(calendar("EvTypeShowAll"))
                oCalendarData.LongDescriptionAvailable = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(calendar("LongDescriptionAvail"))
                ' AvailLangs holds comma-separated language ids, which are turned into
                ' LanguageData entries by createLangArrayFromCSlist.
                oCalendarData.AvailableLanguages = createLangArrayFromCSlist(CStr(calendar("AvailLangs")))
            End If
            Return (oCalendarData)
        Catch ex As Exception
            Throw (New Exception("CalendarAPI->LoadCalendar: " & ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' The collection keys mirror the column names passed to the module. A CalendarID of 0 adds a
    ''' new calendar, any other id updates that calendar, and the module's return value is passed
    ''' back as the result.
    ''' </summary>
    Public Function SaveCalendar(ByVal inCalendar As CalendarData) As Long
        Try
            Dim calendarProperties As New Collection
            calendarProperties.Add(inCalendar.CalendarTitle, "CalendarTitle")
            calendarProperties.Add(inCalendar.CalendarDescription, "CalendarDescription")
            calendarProperties.Add(inCalendar.ShowWeekend, "ShowWeekEnd")
            calendarProperties.Add(inCalendar.RootFolderID, "RootFolderID")
            calendarProperties.Add(inCalendar.TableHeight, "TableHeight")
            calendarProperties.Add(inCalendar.TableWidth, "TableWidth")
            calendarProperties.Add(inCalendar.LocationLabel, "LocationLabel")
            calendarProperties.Add(inCalendar.StartLabel, "StartLabel")
            calendarProperties.Add(inCalendar.EndLabel, "EndLabel")
            calendarProperties.Add(inCalendar.ForwardOnly, "ForwardOnly")
            calendarProperties.Add(inCalendar.EventTypeAvailable, "AvailEvType")
            calendarProperties.Add(inCalendar.EventTypeRequired, "ReqEvType")
            calendarProperties.Add(inCalendar.EventTypeLabel, "EventTypeLabel")
            calendarProperties.Add(inCalendar.EventTypeInstructions, "EvTypeInstruct")
            calendarProperties.Add(inCalendar.ShowAllEventTypes, "EvTypeShowAll")
            calendarProperties.Add(inCalendar.LongDescriptionAvailable, "LongDescriptionAvail")
            If inCalendar.CalendarID = 0 Then
                ' CalendarID is still added, as 0, so that the collection carries the same keys in
                ' both branches.
                calendarProperties.Add(0, "CalendarID")
                Return (EkModuleRef.AddNewCalendar(calendarProperties))
            Else
                calendarProperties.Add(inCalendar.CalendarID, "CalendarID")
                Return (EkModuleRef.UpdateCalendarInfo(calendarProperties))
            End If
        Catch ex As Exception
            Throw (New Exception("CalendarAPI->SaveCalendar: " & ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Ids of zero or below are skipped and reported as success. Any exception from the module
    ''' becomes False rather than propagating.
    ''' </summary>
    Public Function DeleteCalendar(ByVal id As Long) As Boolean
        Dim ret As Boolean = True
        Try
            If id > 0 Then
                ret = EkModuleRef.DeleteCalendarByID(id)
            End If
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Example: "3,7" splits into two entries, each resolved with GetLanguageById. "5" gives a
    ''' one-element array, and an empty string gives Nothing.
    ''' </summary>
    Public Function createLangArrayFromCSlist(ByVal inList As String) As LanguageData()
        Dim ListArray As String()
        Dim langArray() As LanguageData

        If inList <> "" Then
            ' The test is > 0, so a list whose first character is a comma takes the single-value
            ' branch, and the whole string is read as one number.
            If inList.IndexOf(",") > 0 Then
                ListArray = inList.Split(","c)
                ReDim langArray(ListArray.Length - 1)
                For i As Integer = 0 To ListArray.Length - 1
                    langArray(i) = m_siteRef.GetLanguageById(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(ListArray(i)))
                Next
            Else
                ReDim langArray(0)
                langArray(0) = m_siteRef.GetLanguageById(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(inList))
            End If
        Else
            langArray = Nothing
        End If
        Return langArray
    End Function

    ''' <summary>
    ''' Fetches the folder collection for the id and converts it, with its nested children, into a
    ''' FolderData tree whose paths start from an empty prefix.
    ''' </summary>
    Public Function GetFolderWithChildren(ByVal inFolderID As Long) As FolderData
        Dim foldCol As New Collection
        foldCol = EkModuleRef.GetFolder(inFolderID)
        Return pGetFolderWithChildren(foldCol)
    End Function

    ''' <summary>
    ''' Each entry in foldCol is a folder row. Values inside a row that are themselves Collections
    ''' are child folder sets, handled recursively with the path extended by this folder's name.
    ''' </summary>
    Private Function pGetFolderWithChildren(ByVal foldCol As Collection, Optional ByVal inPathName As String = "") As FolderData
        ' A Nothing input gives an empty FolderData.
        If foldCol Is Nothing Then Return (New FolderData())
        Dim Fold As Object
        Dim newFold As New FolderData
        Dim innerFold As Object
        Dim targFold() As FolderData = Nothing
        Dim i As Integer = 0
        ' Every pass writes into the same newFold, so with several entries the returned object
        ' carries the fields of the last one.
        For Each Fold In foldCol
            newFold.Id = Fold("folder_id")
            newFold.ParentId = Fold("parent_id")
            newFold.Name = Fold("folder_name")
            ' Paths are joined with backslashes onto the prefix. A root named Site gives \Site,
            ' and its child News gives \Site\News.
            newFold.NameWithPath = inPathName & "\" & Fold("folder_name")
            newFold.Description = Fold("folder_description")
            newFold.Inherited = Fold("inherit_permissions")
            newFold.InheritedFrom = Fold("inherit_permissions_from")
            newFold.XmlInherited = Fold("inherit_xml")
            newFold.XmlInheritedFrom = Fold("inherit_xml_from")
            newFold.PrivateContent = Fold("private_content")
            newFold.StyleSheet = Fold("style_sheet")
            newFold.ApprovalMethod = Fold("approval_method")
            newFold.MetaInherited = Fold("inherit_meta")
            newFold.MetaInheritedFrom = Fold("inherit_meta_from")

            ' Only members whose runtime type name is collection count as children. Scalar column
            ' values are passed over.
            For Each innerFold In Fold
                If innerFold.GetType.Name.ToLower = "collection" Then
                    ' The child array grows by one slot for each child found and keeps the earlier
                    ' entries.
                    ReDim Preserve targFold(i)
                    ' A folder with Id 0 does not pass its name down, so its children's paths
                    ' start again from the empty prefix.
                    If newFold.Id <> 0 Then
                        targFold(i) = pGetFolderWithChildren(innerFold, inPathName & "\" & Fold("folder_name"))
                    Else
                        targFold(i) = pGetFolderWithChildren(innerFold)
                    End If
                    i += 1
                End If
            Next
            newFold.ChildFolders = targFold
            ' Resetting the array and the counter keeps one entry's children from carrying over
            ' into the next entry.
            targFold = Nothing
            i = 0
        Next
        Return (newFold)
    End Function

#End Region

End Class
