' Offers site map and breadcrumb helpers by delegating to the inherited contentAPI field, set from
' ContentApiInstance before each call. Each of these calls restoreActualUserID with the Content
' instance type in a Finally. The shorter GetFolderBreadcrumbPath overloads supply False defaults
' and funnel into the three-argument form, the only breadcrumb overload that touches contentAPI.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO.LicenseManager
Imports WebsiteMap = Jallavik.Cms.Common.WebsiteMap

Namespace API
    Public Class SiteMap
        Inherits Common

        ''' <summary>
        ''' Defaults are folderId 0 and getSameLevelNodes False, both forwarded unchanged.
        ''' </summary>
        Public Function GetWebsiteMap(Optional ByVal folderId As Long = 0, Optional ByVal getSameLevelNodes As Boolean = False) As WebsiteMap
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetWebsiteMap(folderId, getSameLevelNodes)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Equivalent to calling the full overload with isFolder and addContentTitleToBreadcrumb
        ''' both False; the restore happens once, inside that overload.
        ''' </summary>
        Public Function GetFolderBreadcrumbPath(ByVal id As Long) As SitemapPath()
            Return GetFolderBreadcrumbPath(id, False, False)
        End Function

        ''' <summary>
        ''' Only addContentTitleToBreadcrumb is defaulted here, to False.
        ''' </summary>
        Public Function GetFolderBreadcrumbPath(ByVal id As Long, ByVal isFolder As Boolean) As SitemapPath()
            Return GetFolderBreadcrumbPath(id, isFolder, False)
        End Function

        Public Function GetFolderBreadcrumbPath(ByVal id As Long, ByVal isFolder As Boolean, ByVal addContentTitleToBreadcrumb As Boolean) As SitemapPath()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetFolderBreadcrumbPath(id, isFolder, addContentTitleToBreadcrumb)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' The optional defaults are class name "tellaraSitemap", maxLevel 0, startLevel 0 and an empty
        ''' PageUrl. All are forwarded to the content API as given.
        ''' </summary>
        Public Function RenderWebsiteMap(ByVal webSitemap As WebsiteMap, ByVal displayType As String, Optional ByVal className As String = "tellaraSitemap", Optional ByVal maxLevel As Integer = 0, Optional ByVal startLevel As Integer = 0, Optional ByVal PageUrl As String = "") As String
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.RenderWebsiteMap(webSitemap, displayType, className, maxLevel, startLevel, PageUrl)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' All six arguments go straight to the content API, which builds the HTML; this wrapper
        ''' adds nothing to the markup.
        ''' </summary>
        Public Function RenderFolderBreadcrumbHtml(ByVal nodes() As SitemapPath, ByVal pathSeparator As String, ByVal linkNodes As Boolean, ByVal linkTarget As String, ByVal displayVertical As Boolean, ByVal pageUrl As String) As String
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.RenderFolderBreadcrumbHtml(nodes, pathSeparator, linkNodes, linkTarget, displayVertical, pageUrl)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

    End Class
End Namespace
