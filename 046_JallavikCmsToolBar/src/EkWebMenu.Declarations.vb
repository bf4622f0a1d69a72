' Holds the state and public surface of the web menu toolbar: option fields with their defaults,
' loosely typed properties that set them, and the entry points that turn that state into markup or
' JSON. The constructor must run first, because it validates the request information and creates
' the display, object-info, content-buffer, icon and menu-type objects that the other members
' read. Render chooses an output format, fills m_buttonData through EkTbGetMenuBar and then builds
' the final output with EkTbGetToolbar. RenderLegacy and RenderJson only set flags before
' delegating to Render, and the Legacy functions wrap older helpers for popup scripts, borders and
' menus.
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.API.JS
Imports Jallavik.Cms
Imports Jallavik.Cms.account.CmsShowFileClass
Imports Jallavik.Cms.Interfaces.Context
Imports System.Text
Imports System.Web.Script.Serialization

Partial Public Class EkWebMenu
#Region "Private Declarations"
    ''' <summary>
    ''' These four values, 0 through 3, are exactly the ones the MenuType setter accepts; any other
    ''' number is rejected there.
    ''' </summary>
    Const m_legacyTableMenu As Integer = 1
    Const m_dynamicMenuFull As Integer = 0
    Const m_EditorsMenu As Int32 = 2
    Const m_UXMenuType As Int32 = 3

    ''' <summary>
    ''' Replaced by the constructor's argument, so this initial instance is only a placeholder until
    ''' construction completes.
    ''' </summary>
    Private m_RequestInfo As New Common.EkRequestInformation
    Private m_menuType As EkWebMenuTypes = Nothing
    Private m_displayType As EkWebMenuDisplays = Nothing
    ''' <summary>
    ''' Buffer that other members append menu markup to; Render returns its text when no toolbar is
    ''' drawn and then empties it after every call.
    ''' </summary>
    Private m_menuContent As StringBuilder = Nothing
    Private m_forceLegacy As Boolean = False
    Private m_forceUX As Boolean = False
    ''' <summary>
    ''' Default used until MenuOffDelay is set; the setter converts any value with CLng before
    ''' storing it here.
    ''' </summary>
    Private m_menuOffDelay As Integer = 500
    Private m_outsideBorders As Boolean = True
    Private m_autoAdjustBorder As Boolean = True
    Private m_overColor As String = "#ffff33"
    Private m_outColor As String = "transparent"
    Private m_buttonData As String = ""
    Private m_menuBackgroundColor As String = "white"
    Private m_menuBorderWidth As Int32 = 3
    Private m_menuBorderColor As String = "Green"
    Private m_toolbarBorderWidth As Int32 = 3
    Private m_strError As String = ""
    ''' <summary>
    ''' Both of these fields start at their defaults and are not changed by any code in this
    ''' declaration block.
    ''' </summary>
    Private MessagesRetrived As Boolean = False
    Private ExpressCounter As Integer = 0
    Private g_userMenuType As Integer = -1
    Private g_appPath As String = ""
    ''' <summary>
    ''' Render treats 0 as unset and restores 900 wide by 580 high, so a caller cannot request a
    ''' zero-sized size.
    ''' </summary>
    Private g_Width As Integer = 900
    Private g_Height As Integer = 580
    Private v_cmsPreview As Boolean = False
    Private g_folderPath As String = ""
    Private g_folderid As Long = 0
    Private m_bIsMac As Boolean = False
    Private m_bIsMacInit As Boolean = False
    ''' <summary>
    ''' Despite its name, the constructor fills this with a fresh GUID string; SetMenuGuid,
    ''' WebMenuCount and ToolbarCount all read or write this same value.
    ''' </summary>
    Public g_ekTbWebMenuCount As String = ""
    ''' <summary>
    ''' Public flags that track whether script blocks have been emitted; LegacyToolbarHeader reads
    ''' the legacy flag so the popup script is not written twice.
    ''' </summary>
    Public g_ekTbWebScriptAdded As Boolean = False
    Public g_ektbLegacyScriptAdded As Boolean = False
    Private m_strUserAgent As String = ""
    Private m_strQueryString As String = ""
    Private m_strUrl As String = ""
    Private m_strNewSite
    Private m_strEditMenuLink As String = ""
    Private g_ekClientControlParam As String = ""
    Private m_membershipButtonBar As String = ""
    Private m_AddButtonTextOverride As String = ""
    Private m_SelectedContentType As Common.EkEnumeration.CMSContentType
    Private g_ekCacheIdentifier As String = ""


    Private m_seltaxonomyid As Long = 0
    ''' <summary>
    ''' Initialised inline so the list and the serializer exist before any member uses them, without
    ''' waiting for the constructor.
    ''' </summary>
    Private m_UXMenu As List(Of UXMenuItem) = New List(Of UXMenuItem)()
    Private m_JsonSerializer As JavaScriptSerializer = New JavaScriptSerializer()

    ''' <summary>
    ''' Both are created lazily, on first use in IsUXEnabled or RenderJson, and are then reused for
    ''' the rest of the instance's life.
    ''' </summary>
    Private m_IUser As Jallavik.Cms.User.IUser
    Private m_CmsContextService As ICmsContextService

#End Region '"Private Declarations"

    ''' <summary>
    ''' Overwrites the GUID generated in the constructor, which lets a caller give this menu a known
    ''' id instead.
    ''' </summary>
    Public WriteOnly Property SetMenuGuid() As String
        Set(ByVal value As String)
            g_ekTbWebMenuCount = value
        End Set
    End Property

    Public WriteOnly Property SetClientControlParam() As String
        Set(ByVal value As String)
            g_ekClientControlParam = value
        End Set
    End Property

    Public WriteOnly Property CacheIdentifier() As String
        Set(ByVal value As String)
            g_ekCacheIdentifier = value
        End Set
    End Property

    Public ReadOnly Property EditMenuLink() As String
        Get
            ' Cleared on every read, so the link never carries over from an earlier call whose
            ' conditions no longer hold.
            m_strEditMenuLink = ""
            ' Because And does not short-circuit, EkTbDrawToolbar runs on every read, even when
            ' the user is not logged in or the display is not a menu.
            If IsLoggedIn And DisplayType.DisplayType = DisplayType.Menu And EkTbDrawToolbar() Then
                ' The ampersands are written as &amp; because the link goes into HTML markup.
                m_strEditMenuLink = g_appPath & "workarea.aspx?page=collections.aspx&amp;action=ViewMenu&amp;nid=" & m_menuInformation.ObjectId & "&amp;folderid=" & m_menuInformation.FolderId & "&amp;LangType=" & m_RequestInfo.ContentLanguage
            End If
            Return m_strEditMenuLink
        End Get
    End Property

    Public Property ForceLegacy() As Boolean
        Get
            Return m_forceLegacy
        End Get
        Set(ByVal value As Boolean)
            m_forceLegacy = value
        End Set
    End Property

    Public ReadOnly Property IsLoggedIn() As Boolean
        Get
            ' Both ids must be positive; for example, UserId 5 with UniqueId 0 counts as logged
            ' out.
            If m_RequestInfo.UserId > 0 And m_RequestInfo.UniqueId > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property OpenNewWindow() As String
        Get
            Return "window.open(this.href);return false;"
        End Get
    End Property

    Public ReadOnly Property IsAdmin() As Boolean
        Get
            Dim result As Boolean = False
            If IsLoggedIn Then
                ' The content object is built only on first need and then reused by later checks.
                If m_objContRef Is Nothing Then
                    m_objContRef = New Content.EkContent(m_RequestInfo)
                End If
                ' Checks the users/IsAdmin permission with zero ids, so the result depends on the
                ' current user alone and not on any particular content item.
                result = m_objContRef.IsAllowed(0, 0, "users", "IsAdmin", 0)
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property IsUXEnabled() As Boolean
        Get
            ' A forced UX flag wins before ForceLegacy is consulted, so once RenderJson has set
            ' it, RenderLegacy on the same instance still takes the JSON path.
            If m_forceUX Then
                Return True
            End If
            Dim result As Boolean = False
            If m_CmsContextService Is Nothing Then
                m_CmsContextService = Jallavik.Cms.Framework.UI.ServiceFactory.CreateCmsContextService()
            End If
            If m_IUser Is Nothing Then
                m_IUser = Jallavik.Cms.ObjectFactory.GetUser()
            End If
            ' All five conditions must hold: an HTML5 device, the toolbar enabled for the
            ' template, a logged-in CMS user, and no forced legacy mode. The And operator
            ' evaluates every operand.
            If m_CmsContextService.IsDeviceHTML5 And m_CmsContextService.IsToolbarEnabledForTemplate And m_IUser.IsLoggedIn And m_IUser.IsCmsUser And Not ForceLegacy Then
                result = True
                ' Reading this property has a side effect: it switches the menu type to the UX
                ' menu whenever it returns True.
                MenuType = MenuType.UXMenu
            End If
            Return result
        End Get
    End Property

    Public Property MenuType() As Object
        Get
            Dim result As Object = m_menuType
            Return result
        End Get
        Set(ByVal value As Object)
            ' Nothing and an empty string both convert to "" and raise an error, as does any
            ' number outside 0 to 3. A valid value replaces the whole EkWebMenuTypes object rather
            ' than changing the existing one.
            If Convert.ToString(value) = "" Then
                Err.Raise(1, "", "Illegal MenuType specified.")
            ElseIf CLng(value) <> 0 And CLng(value) <> 1 And CLng(value) <> 2 And CLng(value) <> 3 Then
                Err.Raise(1, "", "Illegal MenuType specified.")
            End If
            m_menuType = New EkWebMenuTypes()
            m_menuType.MenuType = CLng(value)
        End Set
    End Property

    Public Property WebMenuCount() As Object
        Get
            Dim result As Object = g_ekTbWebMenuCount
            Return result
        End Get
        Set(ByVal value As Object)
            g_ekTbWebMenuCount = value
        End Set
    End Property

    Public Property UserAgent() As Object
        Get
            Dim result As Object = m_strUserAgent
            Return result
        End Get
        Set(ByVal value As Object)
            m_strUserAgent = value
        End Set
    End Property

    Public Property NewSite() As Object
        Get
            Dim result As Object = m_strNewSite
            Return result
        End Get
        Set(ByVal value As Object)
            m_strNewSite = value
        End Set
    End Property

    Public Property FolderId() As Object
        Get
            Dim result As Object = g_folderid
            Return result
        End Get
        Set(ByVal value As Object)
            g_folderid = value
        End Set
    End Property

    Public Property FolderPath() As Object
        Get
            Dim result As Object = g_folderPath
            Return result
        End Get
        Set(ByVal value As Object)
            g_folderPath = value
        End Set
    End Property

    Public Property URL() As Object
        Get
            Dim result As Object = m_strUrl
            Return result
        End Get
        Set(ByVal value As Object)
            m_strUrl = value
        End Set
    End Property

    Public Property cmsPreview() As Object
        Get
            Dim result As Object = v_cmsPreview
            Return result
        End Get
        Set(ByVal value As Object)
            v_cmsPreview = value
        End Set
    End Property

    Public Property UserMenuTypes() As Object
        Get
            Dim result As Object = g_userMenuType
            Return result
        End Get
        Set(ByVal value As Object)
            ' CLng throws on values that cannot be converted, so a non-numeric input fails here
            ' instead of being stored.
            g_userMenuType = CLng(value)
        End Set
    End Property

    Public Property Width() As Object
        Get
            Dim result As Object = g_Width
            Return result
        End Get
        Set(ByVal value As Object)
            ' Nothing is ignored and keeps the current size. A 0 is stored but later replaced by
            ' the default during Render.
            If value IsNot Nothing Then
                g_Width = value
            End If
        End Set
    End Property

    Public Property Height() As Object
        Get
            Dim result As Object = g_Height
            Return result
        End Get
        Set(ByVal value As Object)
            If value IsNot Nothing Then
                g_Height = value
            End If
        End Set
    End Property

    Public Property QueryString() As Object
        Get
            Dim result As Object = m_strQueryString
            Return result
        End Get
        Set(ByVal value As Object)
            m_strQueryString = value
        End Set
    End Property

    Public ReadOnly Property DisplayType() As EkWebMenuDisplays
        Get
            Dim result As Object = m_displayType
            Return result
        End Get
    End Property

    Public Property MenuOffDelay() As Object
        Get
            ' The value goes through CLng in both directions, so a caller passing the string "750"
            ' stores the number 750.
            Dim result As Object = CLng(m_menuOffDelay)
            Return result
        End Get
        Set(ByVal value As Object)
            m_menuOffDelay = CLng(value)
        End Set
    End Property

    Public Property MenuBackgroundColor() As Object
        Get
            Dim result As Object = m_menuBackgroundColor
            Return result
        End Get
        Set(ByVal value As Object)
            m_menuBackgroundColor = value
        End Set
    End Property

    Public Property MenuBorderWidth() As Object
        Get
            Dim result As Object = m_menuBorderWidth
            Return result
        End Get
        Set(ByVal value As Object)
            m_menuBorderWidth = value
        End Set
    End Property

    Public Property ToolbarBorderWidth() As Object
        Get
            Dim result As Object = m_toolbarBorderWidth
            Return result
        End Get
        Set(ByVal value As Object)
            m_toolbarBorderWidth = value
        End Set
    End Property

    Public Property MenuBorderColor() As Object
        Get
            Dim result As Object = m_menuBorderColor
            Return result
        End Get
        Set(ByVal value As Object)
            m_menuBorderColor = value
        End Set
    End Property

    Public Property OutSideBorders() As Object
        Get
            Dim result As Object = m_outsideBorders
            Return result
        End Get
        Set(ByVal value As Object)
            m_outsideBorders = value
        End Set
    End Property

    Public Property AutoAdjustOutsideBorder() As Object
        Get
            Dim result As Object = m_autoAdjustBorder
            Return result
        End Get
        Set(ByVal value As Object)
            m_autoAdjustBorder = value
        End Set
    End Property

    Public Property OverColor() As Object
        Get
            Dim result As Object = m_overColor
            Return result
        End Get
        Set(ByVal value As Object)
            m_overColor = value
        End Set
    End Property

    Public Property OutColor() As Object
        Get
            Dim result As Object = m_outColor
            Return result
        End Get
        Set(ByVal value As Object)
            m_outColor = value
        End Set
    End Property

    Public ReadOnly Property ObjectInformation() As EkWebMenuObjInfo
        Get
            Dim result As Object = m_menuInformation
            Return result
        End Get
    End Property

    Public ReadOnly Property MenuContent() As StringBuilder
        Get
            Dim result As Object = m_menuContent
            Return result
        End Get
    End Property

    Public ReadOnly Property buttonData() As Object
        Get
            Dim result As Object = m_buttonData
            Return result
        End Get
    End Property

    Public ReadOnly Property ToolbarCount() As Object
        Get
            Dim result As Object = g_ekTbWebMenuCount
            Return result
        End Get
    End Property

    Public Property AddText() As String
        Get
            Return m_AddButtonTextOverride
        End Get
        Set(ByVal value As String)
            m_AddButtonTextOverride = value
        End Set
    End Property

    Public Property SelectedContentType() As Common.EkEnumeration.CMSContentType
        Get
            Return m_SelectedContentType
        End Get
        Set(ByVal value As Common.EkEnumeration.CMSContentType)
            m_SelectedContentType = value
        End Set
    End Property

    Public Sub New(ByVal ReqInfo As Common.EkRequestInformation)
        m_RequestInfo = ReqInfo
        ' Validation runs before any field is read from the request information, so every value
        ' taken from it below comes from an object that has passed that check.
        Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        m_displayType = New EkWebMenuDisplays()
        m_menuInformation = New EkWebMenuObjInfo()
        m_menuContent = New StringBuilder("")
        ' Icon paths are rooted under the application path, for example "/site/" gives
        ' "/site/images/ui/icons/".
        m_buttonIcons = New EkWebMenuButtonIcons(m_RequestInfo.ApplicationPath & "images/ui/icons/")
        m_menuType = New EkWebMenuTypes()
        g_userMenuType = m_RequestInfo.UserMenuType
        ' The starting menu type comes from the user's saved preference. This assignment does not
        ' go through the MenuType setter, so the 0 to 3 check is not applied to it.
        m_menuType.MenuType = g_userMenuType
        g_appPath = m_RequestInfo.ApplicationPath
        v_cmsPreview = m_RequestInfo.PreviewMode
        ' The braces and hyphens are stripped so the id is a compact hexadecimal string, usable
        ' inside element ids and script names.
        g_ekTbWebMenuCount = Replace(Replace(Guid.NewGuid().ToString(), "{", ""), "-", "")
        m_strEditMenuLink = ""
        m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
    End Sub

    Public Function LegacyPopUpHeader() As String
        Dim result As String = EkTbGetLegacyPopupScript()
        Return result
    End Function

    Public Function LegacyGenerateBorder() As Boolean
        Dim result As Boolean = EkTbCookieLoginInfo()
        Return result
    End Function

    Public Function LegacyGenerateBorderExt() As Object
        Dim result As Object = EkTbCookieLoginInfo()
        ' The late-bound comparison treats a True login result as the signal to load permissions
        ' for the menu object before generating the border; otherwise the login result itself is
        ' returned.
        If result = True Then
            m_objContRef = New Content.EkContent(m_RequestInfo)
            m_userPermissions = m_objContRef.CanIv2_0(m_menuInformation.ObjectId, "content")
            result = EkTbGenerateBorder()
        End If
        Return result
    End Function

    Public Function LegacyToolbarHeader() As Object
        Dim result As Object = ""
        ' The popup script is prepended only while the legacy-script flag is unset; the toolbar
        ' markup is always appended after it.
        If Not g_ektbLegacyScriptAdded Then
            result = result & EkTbGetLegacyPopupScript()
        End If
        result = result & EkTbGetLegacyToolbar()
        Return result
    End Function

    Public Function LegacyMenuConfig(ByVal menuObj As Object, ByVal id As Object) As Object
        ' The helper configures menuObj, and the function then returns the same object it was
        ' given.
        EkTbLegacyMenuConfig(menuObj, id)
        Dim result As Object = menuObj
        Return result
    End Function

    Public Function LegacyMenu(ByVal menuObj As Object, ByVal id As Object) As Object
        Dim result As Object = EkTbLegacyMenu(menuObj, id)
        Return result
    End Function

    Public Function Render(ByVal bret As Boolean) As String
        ' Icon selection depends on whether the request comes from a membership user; any nonzero
        ' flag counts as a member.
        m_buttonIcons.IsMember = (m_RequestInfo.IsMembershipUser <> 0)
        If g_Width = 0 Then
            g_Width = 900
        End If
        If g_Height = 0 Then
            g_Height = 580
        End If
        Dim result As String
        ' When no toolbar is drawn, the result is only the markup already collected in
        ' m_menuContent.
        If EkTbDrawToolbar() Then
            EkTbMenuConfig()
            If Len(m_strError) > 0 Then
                result = m_strError
            End If
            Dim outputType As ToolbarOutputType
            ' The format is chosen in priority order: JSON when UX is enabled, a list for the
            ' editors menu, and a table in all other cases. Checking IsUXEnabled can itself switch
            ' the menu type to UX.
            If IsUXEnabled Then
                outputType = ToolbarOutputType.JSON
            ElseIf Convert.ToInt32(MenuType.MenuType) = Convert.ToInt32(MenuType.EditorsMenu) Then
                outputType = ToolbarOutputType.List
            Else
                outputType = ToolbarOutputType.Table
            End If
            m_buttonData = EkTbGetMenuBar(outputType)
            If Len(m_strError) > 0 Then
                result = m_strError
            End If
            ' The bret flag is passed straight to EkTbGetToolbar; the parameterless overload below
            ' always passes True.
            result = EkTbGetToolbar(bret)
        Else
            result = m_menuContent.ToString()
        End If
        ' Clearing the buffer after each call means a second Render on the same instance starts
        ' from empty content.
        m_menuContent.Length = 0
        Return result
    End Function

    Public Function Render() As String
        m_buttonIcons.IsMember = (m_RequestInfo.IsMembershipUser <> 0)
        If g_Width = 0 Then
            g_Width = 900
        End If
        If g_Height = 0 Then
            g_Height = 580
        End If
        Dim result As String
        If EkTbDrawToolbar() Then
            EkTbMenuConfig()
            If Len(m_strError) > 0 Then
                result = m_strError
            End If
            Dim outputType As ToolbarOutputType
            If IsUXEnabled Then
                outputType = ToolbarOutputType.JSON
            ElseIf Convert.ToInt32(MenuType.MenuType) = Convert.ToInt32(MenuType.EditorsMenu) Then
                outputType = ToolbarOutputType.List
            Else
                outputType = ToolbarOutputType.Table
            End If
            m_buttonData = EkTbGetMenuBar(outputType)
            If Len(m_strError) > 0 Then
                result = m_strError
            End If
            result = EkTbGetToolbar(True)
        Else
            result = m_menuContent.ToString()
        End If
        m_menuContent.Length = 0
        Return result
    End Function

    Public Function RenderLegacy() As String
        ' Setting this flag makes IsUXEnabled return False unless UX has already been forced, so
        ' the output falls back to a list or a table.
        ForceLegacy = True
        Return Render()
    End Function

    Public Function RenderJson() As String
        If m_IUser Is Nothing Then
            m_IUser = Jallavik.Cms.ObjectFactory.GetUser()
        End If
        ' Only logged-in CMS users get a rendered toolbar. Anyone else receives an empty JSON
        ' object, "{}", without any rendering.
        If m_IUser.IsLoggedIn And m_IUser.IsCmsUser Then
            MenuType = MenuType.UXMenu
            ' Forcing UX here makes IsUXEnabled return True whatever the device or template, so
            ' Render always chooses the JSON output.
            m_forceUX = True
            Return Render()
        End If
        Return "{}"
    End Function
End Class
