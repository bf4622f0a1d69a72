' Wraps site-level operations: languages, client day and month names, site variables, task
' permissions and a few cookie helpers. Each member puts SiteApiInstance into the inherited
' siteAPI field and makes one call. It then calls restoreActualUserID with the Site instance type
' in a Finally, so that step happens on both normal return and exception. The cookie members
' follow the same sequence but do their work through CommonAPIInstance.
Imports Jallavik.Cms.API.Content
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.API.Settings
Imports Jallavik.Cms.API.Membership
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.SiteAPI

Namespace API
    Public Class Site
        Inherits Common

        ''' <summary>
        ''' Id is forwarded unchanged; the method returns nothing, so the caller sees failure only
        ''' as an exception, which still passes through the Finally.
        ''' </summary>
        Public Sub BreakTaskPermissionInherit(ByVal Id As Long)
            Try
                siteAPI = Me.SiteApiInstance
                siteAPI.BreakTaskPermissionInherit(Id)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Sub
        Public Function GetAllActiveLanguages() As LanguageData()
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetAllActiveLanguages()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function
        ''' <summary>
        ''' Sort column and direction are passed straight through to the site API without checking.
        ''' </summary>
        Public Function GetAllLanguages(ByVal orderBy As LanguageDataSet.SortBy, ByVal direction As LanguageDataSet.SortDirection) As LanguageData()
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetAllLanguages(orderBy, direction)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function
        ''' <summary>
        ''' The parameterless form fixes the order to language name ascending; a caller wanting
        ''' descending order must use the two-argument overload.
        ''' </summary>
        Public Function GetAllLanguages() As LanguageData()
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetAllLanguages(LanguageDataSet.SortBy.LanguageName, LanguageDataSet.SortDirection.Asc)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function
        Public Function GetClientDayNames() As String
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetClientDayNames()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function
        Public Function GetClientMonthNames() As String
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetClientMonthNames()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function
        ''' <summary>
        ''' Id is a Long but the site API lookup takes an Integer. CInt raises OverflowException for
        ''' values outside the Int32 range, such as 3000000000, before any lookup is made, and the
        ''' Finally still runs.
        ''' </summary>
        Public Function GetLanguage(ByVal Id As Long) As LanguageData
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetLanguageById(CInt(Id))
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function

        ''' <summary>
        ''' When omitted, SortBy defaults to Undefined and SortDirection to Asc.
        ''' </summary>
        Public Function GetLanguages(ByVal State As LanguageDataSet.LanguageState, Optional ByVal SortBy As LanguageDataSet.SortBy = LanguageDataSet.SortBy.Undefined, Optional ByVal SortDirection As LanguageDataSet.SortDirection = LanguageDataSet.SortDirection.Asc) As LanguageDataSet.LanguageDataTable
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetLanguages(State, SortBy, SortDirection)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function

        ''' <summary>
        ''' When called without an argument, Id is -1 and is forwarded as is; this method gives that
        ''' value no meaning of its own.
        ''' </summary>
        Public Function GetSiteVariables(Optional ByVal Id As Long = -1) As SettingsData
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetSiteVariables(Id)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Long produced by the site API for the given Id and Type pair; Type is an
        ''' Integer code passed unchanged.
        ''' </summary>
        Public Function GetTaskPermission(ByVal Id As Long, ByVal Type As Integer) As Long
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.GetTaskPermission(Id, Type)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function

        Public Function IsTaskPermissionInherited(ByVal Id As Long) As Boolean
            Try
                siteAPI = Me.SiteApiInstance
                Return siteAPI.IsTaskPermissionInherited(Id)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function

        ''' <summary>
        ''' UserType and PermissionType are plain Integer codes forwarded unchanged; no range check
        ''' is made here.
        ''' </summary>
        Public Sub SetTaskPermission(ByVal Id As Long, ByVal UserType As Integer, ByVal PermissionType As Integer)
            Try
                siteAPI = Me.SiteApiInstance
                siteAPI.SetTaskPermission(Id, UserType, PermissionType)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Sub

        ''' <summary>
        ''' LanguageIDs arrives as one string and is forwarded without parsing, so its format is set
        ''' by the site API.
        ''' </summary>
        Public Sub UpdateSiteEnabledLanguages(ByVal LanguageIDs As String)
            Try
                siteAPI = Me.SiteApiInstance
                siteAPI.UpdateSiteEnabledLanguages(LanguageIDs)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Sub

        ''' <summary>
        ''' The same Hashtable object is handed on; this wrapper reads none of its keys.
        ''' </summary>
        Public Sub UpdateSiteVariables(ByVal item As Hashtable)
            Try
                siteAPI = Me.SiteApiInstance
                siteAPI.UpdateSiteVariables(item)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Sub
        'Common API methods wrapper by Site API ----------------------------
        Public Sub DeleteCookie()
            Try
                ' siteAPI is refreshed here even though the work is done by CommonAPIInstance,
                ' keeping the same sequence as the other members before the Site restore in
                ' Finally.
                siteAPI = Me.SiteApiInstance
                Me.CommonAPIInstance.DeleteCookie()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Sub
        ''' <summary>
        ''' Returns whatever CommonAPIInstance reports for Keyname, unaltered.
        ''' </summary>
        Public Function GetCookieValue(ByVal Keyname As String) As String
            Try
                siteAPI = Me.SiteApiInstance
                Return Me.CommonAPIInstance.GetCookieValue(Keyname)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Function
        ''' <summary>
        ''' Keyname and CookieValue go to CommonAPIInstance as given, with the same Site-typed
        ''' restore afterwards.
        ''' </summary>
        Public Sub SetCookieValue(ByVal Keyname As String, ByVal CookieValue As String)
            Try
                siteAPI = Me.SiteApiInstance
                Me.CommonAPIInstance.SetCookieValue(Keyname, CookieValue)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Site)
            End Try
        End Sub
    End Class
End Namespace
