' Builds the CMS editing toolbar for one content object, either as rendered markup or as
' structured data parsed from JSON. Both public methods get a fresh menu from CreateEkWebMenu,
' which seeds it from the CMS cookie, the current HTTP request and the cached request information.
' They then copy the caller's object details onto the menu's ObjectInformation and render it. They
' differ only in the DataOnly flag and the render call. Any failure is swallowed: the markup
' method returns an empty string and the data method returns Nothing.
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.BusinessObjects
Imports Newtonsoft.Json

#Region "Class"
''' <summary>
''' Gets html fragment for toolbar
''' </summary>
''' <remarks></remarks>
Public Class ToolBarManager
    Implements IToolBarManager
    Implements ICmsObject

#End Region

#Region "Members"

    ''' <summary>
    ''' Holds the request information. It stays Nothing until RequestInformation is first read, and
    ''' that value is then reused for later menus.
    ''' </summary>
    Private _requestInfo As EkRequestInformation

#End Region

#Region "Constructor"

    Public Sub New()
        _requestInfo = Nothing
    End Sub

#End Region

#Region "Accessors"

    Private Property RequestInformation() As EkRequestInformation Implements ICmsObject.RequestInformation
        Get
            ' Loads lazily from the request info provider. Setting the property to Nothing makes
            ' the next read fetch it again.
            If IsNothing(_requestInfo) Then
                _requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation()
            End If
            Return _requestInfo
        End Get
        Set(ByVal value As EkRequestInformation)
            _requestInfo = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the Toolbar Markup for the given page and toolbar info
    ''' </summary>
    ''' <param name="webInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetToolbarMarkup(ByVal webInfo As EkWebMenuObjInfo) As String Implements IToolBarManager.GetToolbarMarkup
        Try
            ' A new menu is built on every call. Only the listed fields are copied from webInfo,
            ' so any other settings on webInfo have no effect.
            Dim CMSToolbar As EkWebMenu = CreateEkWebMenu()
            Dim menuInfo As EkWebMenuObjInfo = CMSToolbar.ObjectInformation
            menuInfo.ControlId = webInfo.ControlId
            menuInfo.ObjectUniqueId = webInfo.ObjectUniqueId
            menuInfo.FolderId = webInfo.FolderId
            menuInfo.ObjectType = webInfo.ObjectType
            menuInfo.ObjectId = webInfo.ObjectId
            menuInfo.ObjectStatus = webInfo.ObjectStatus
            menuInfo.ObjectLanguage = webInfo.ObjectLanguage
            menuInfo.ObjectTitle = webInfo.ObjectTitle
            menuInfo.AddText = webInfo.AddText
            menuInfo.SelTaxonomyId = webInfo.SelTaxonomyId
            ' In-context editing is forced off whatever the caller passed.
            menuInfo.EnableEditInContext = False

            ' With DataOnly False the full legacy markup is rendered, unlike GetToolbarData, which
            ' sets it True.
            menuInfo.DataOnly = False

            CMSToolbar.DisplayType.DisplayType = webInfo.DisplayType.DisplayType
            CMSToolbar.MenuType = "2"
            CMSToolbar.SelectedContentType = webInfo.ContentType
            Return CMSToolbar.RenderLegacy().ToString()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the Toolbar data for the given page and toolbar info
    ''' </summary>
    ''' <param name="webInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetToolbarData(ByVal webInfo As EkWebMenuObjInfo) As ToolbarData Implements IToolBarManager.GetToolbarData
        Try
            Dim CMSToolbar As EkWebMenu = CreateEkWebMenu()
            Dim menuInfo As EkWebMenuObjInfo = CMSToolbar.ObjectInformation
            menuInfo.ControlId = webInfo.ControlId
            menuInfo.ObjectUniqueId = webInfo.ObjectUniqueId
            menuInfo.FolderId = webInfo.FolderId
            menuInfo.ObjectType = webInfo.ObjectType
            menuInfo.ObjectId = webInfo.ObjectId
            menuInfo.ObjectStatus = webInfo.ObjectStatus
            menuInfo.ObjectLanguage = webInfo.ObjectLanguage
            menuInfo.ObjectTitle = webInfo.ObjectTitle
            menuInfo.AddText = webInfo.AddText
            menuInfo.SelTaxonomyId = webInfo.SelTaxonomyId
            menuInfo.EnableEditInContext = False

            ' DataOnly True goes with RenderJson below, so the menu emits data rather than markup.
            menuInfo.DataOnly = True

            CMSToolbar.DisplayType.DisplayType = webInfo.DisplayType.DisplayType
            CMSToolbar.MenuType = "2"
            CMSToolbar.SelectedContentType = webInfo.ContentType
            Dim jsonString As String = CMSToolbar.RenderJson().ToString()
            ' The JSON must match the shape of ToolbarData. A parse error falls into the Catch, so
            ' callers must check for Nothing.
            Dim toolbarData As ToolbarData = JsonConvert.DeserializeObject(Of ToolbarData)(jsonString)
            Return toolbarData
        Catch
            Return Nothing
        End Try
    End Function


#End Region

#Region "IO"
    Private Function CreateEkWebMenu() As EkWebMenu
        Dim returnValue As EkWebMenu = Nothing
        ' The cookie is read outside the Try, so an exception from GetEcmCookie propagates without
        ' the method tag.
        Dim cookie As HttpCookie = RequestInformationManager.GetEcmCookie()

        Try
            returnValue = New EkWebMenu(RequestInformation)
            ' A missing cookie or a non-numeric height or width throws here, and the Catch below
            ' rewraps it.
            returnValue.Height = CType(cookie("height"), Integer)
            returnValue.Width = CType(cookie("width"), Integer)
            ' The server variables are copied only when an HTTP context exists. Otherwise
            ' QueryString, URL and UserAgent keep the menu's defaults.
            If (Not (HttpContext.Current Is Nothing)) Then
                returnValue.QueryString = HttpContext.Current.Request.ServerVariables("QUERY_STRING")
                returnValue.URL = HttpContext.Current.Request.ServerVariables("URL")
                returnValue.UserAgent = HttpContext.Current.Request.ServerVariables("http_user_agent")
            End If
            returnValue.cmsPreview = RequestInformation.PreviewMode
            returnValue.NewSite = cookie("new_site")
            ' The folder id is converted only when it is non-empty, so an empty cookie value
            ' leaves the menu's FolderId untouched.
            If (Not (cookie("folderid") = "")) Then
                returnValue.FolderId = CType(cookie("folderid"), Long)
            End If
            returnValue.FolderPath = cookie("folderpath")
        Catch ex As Exception
            ' The rethrown exception keeps only the original message with a method tag appended,
            ' and the public methods' Catch blocks absorb it.
            Throw (New Exception(ex.Message & "[CreateToolbarobj]"))
        Finally

        End Try
        Return returnValue
    End Function
#End Region

End Class
