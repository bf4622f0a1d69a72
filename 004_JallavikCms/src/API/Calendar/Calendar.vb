Option Strict On
Option Explicit On

Namespace API.Calendar
        ''' <summary>
        ''' Wraps the calendar API. Every call restores the acting user in Finally, including when
        ''' it throws.
        ''' </summary>
        Public Class Calendar
            Inherits Common

#Region "Methods"

#Region "Service Methods"


            ''' <summary>
            ''' Create an array of LanguageData objects from a comma separated list of numbers
            ''' </summary>
            ''' <param name="inList">comma separated list of language numbers</param>
            ''' <returns>array of LanguageData objects</returns>
            ''' <remarks>Used in webservice interface</remarks>
            Public Overloads Function CreateLangArrayFromCSlist(ByVal inList As String) As LanguageData()
                ' Part of the web service interface. The list is passed through unparsed.
                Try
                    calendarAPI = Me.CalendarApiInstance
                    Return calendarAPI.createLangArrayFromCSlist(inList)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Calendar)
                End Try
            End Function

            ''' <summary>
            ''' Get next level of libraries from a parent folder
            ''' </summary>
            ''' <param name="inFolderID">Parent Folder (Number)</param>
            ''' <returns>FolderData object containing a list FolderData objects.</returns>
            Public Overloads Function GetFolderWithChildren(ByVal inFolderID As Long) As FolderData
                ' Returns only the next level below the given folder, not the full tree.
                Try
                    calendarAPI = Me.CalendarApiInstance
                    Return calendarAPI.GetFolderWithChildren(inFolderID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Calendar)
                End Try
            End Function

#End Region

#End Region

#Region "Helper Methods"

#Region "Calendar"

            ''' <summary>
            ''' This function returns an array of CalendarData values from ek_calendar. The order of the sorting is based 
            ''' on CalendarData.CalendarOrder, with 1 being a higher value than 0 when sorting. 
            ''' </summary>
            ''' <returns>List of CalendarData objects</returns>
            Overloads Function GetAllCalendars() As CalendarData()
                ' Helper methods without an access modifier are Public, as is the VB default for
                ' class members.
                Try
                    calendarAPI = Me.CalendarApiInstance
                    Return calendarAPI.LoadAllCalendars()
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Calendar)
                End Try
            End Function

            Overloads Function GetCalendar(ByVal CalendarID As Long) As CalendarData
                Try
                    calendarAPI = Me.CalendarApiInstance
                    ' Loads a single calendar by its ID.
                    Return calendarAPI.LoadCalendar(CalendarID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Calendar)
                End Try
            End Function
            ''' <summary>
            ''' This Function adds or updates the Calendar held in inCalendar to ek_calendar table and returns 
            ''' that calendar's id. If the record is inserted, the inputed records id is 0 and the returned 
            ''' value is the new id. For an updated record, the inputed id is saved to ek_calendar and returned as the 
            ''' returned id. 
            ''' </summary>
            ''' <param name="inCalendar">CalendarData Object</param>
            ''' <returns>Calendar ID</returns>
            Overloads Function SaveCalendar(ByVal inCalendar As CalendarData) As Long
                Try
                    calendarAPI = Me.CalendarApiInstance
                    ' The returned ID is the one to keep, because an insert assigns a new one.
                    Return calendarAPI.SaveCalendar(inCalendar)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Calendar)
                End Try
            End Function
            ''' <summary>
            ''' Delete object from source
            ''' </summary>
            ''' <param name="id">Object ID</param>
            ''' <returns>True: Delete, False: Error</returns>
            Overloads Function DeleteCalendar(ByVal id As Long) As Boolean
                Try
                    calendarAPI = Me.CalendarApiInstance
                    ' A False result reports an error rather than throwing, per the contract
                    ' above.
                    Return calendarAPI.DeleteCalendar(id)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Calendar)
                End Try
            End Function

#End Region

#End Region

        End Class
End Namespace
