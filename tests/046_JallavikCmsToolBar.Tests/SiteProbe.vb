Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Cache
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.User
Imports Microsoft.Practices.Unity

''' <summary>
''' The request information of the tests' site: user 5 with session 7 (or the anonymous user), the
''' site under /site/, its work area /site/WorkArea/, the request cache on.
''' </summary>
Public Class TestRequestInfo
    Implements IRequestInfoProvider

    Public Shared UserId As Long = 5

    Public Function GetRequestInformation() As EkRequestInformation Implements IRequestInfoProvider.GetRequestInformation
        Dim info As New EkRequestInformation()
        info.UserId = UserId
        info.CallerId = UserId
        info.UniqueId = If(UserId > 0, 7, 0)
        info.SitePath = "/site/"
        info.ApplicationPath = "/site/WorkArea/"
        info.ContentLanguage = 1033
        info.EnableRequestCache = True
        info.ShowBorders = True
        Return info
    End Function
End Class

''' <summary>
''' The signed-in CMS user that ObjectFactory.GetUser gives in the tests' site (no built part
''' implements IUser yet).
''' </summary>
Public Class SignedInUser
    Inherits RealProxy

    Public Sub New()
        MyBase.New(GetType(IUser))
    End Sub

    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        Dim methodCall As IMethodCallMessage = DirectCast(msg, IMethodCallMessage)
        Dim value As Object = Nothing
        If methodCall.MethodName = "get_IsLoggedIn" OrElse methodCall.MethodName = "get_IsCmsUser" Then
            value = True
        End If
        Return New ReturnMessage(value, Nothing, 0, methodCall.LogicalCallContext, methodCall)
    End Function
End Class

''' <summary>
''' Renders toolbars in the domain it runs in, for a request of the site whose folder permissions
''' the request cache holds (in place of SQL Server). The parts the site's containers name load
''' from their build output, as the site's bin holds them all.
''' </summary>
Public Class SiteProbe
    Inherits MarshalByRefObject

    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))

    ''' <summary>
    ''' ObjectFactory, the UI services and the serializer read their configuration before HttpRuntime
    ''' is first used: under Mono that use hands ConfigurationManager over to the web configuration
    ''' system.
    ''' </summary>
    Public Sub New()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf Resolve
        Dim container As Object = ObjectFactory.Container
        Dim context As Object = ServiceFactory.CreateCmsContextService()
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        AppDomain.CurrentDomain.SetData(".appPath", Path.Combine(Path.GetTempPath(), "site") & "/")
        AppDomain.CurrentDomain.SetData(".appVPath", "/site")
    End Sub

    Private Shared Function Resolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Dim file As String = New AssemblyName(args.Name).Name & ".dll"
        For Each part As String In Directory.GetDirectories(Root)
            Dim candidate As String = Path.Combine(part, "src", "bin", "Debug", "net48", file)
            If System.IO.File.Exists(candidate) Then
                Return Assembly.LoadFrom(candidate)
            End If
        Next
        Return Nothing
    End Function

    Private Shared Sub BeginRequest(ByVal userId As Long, ByVal inMembership As Boolean)
        TestRequestInfo.UserId = userId
        HttpContext.Current = Nothing
        ' The containers first: they read this domain's configuration before a request exists.
        ObjectFactory.Container.UnityContainer.RegisterInstance(Of IUser)(DirectCast(New SignedInUser().GetTransparentProxy(), IUser))
        Dim request As New HttpRequest("page.aspx", "http://127.0.0.1/site/page.aspx", "")
        Dim cookie As New HttpCookie("ecm")
        cookie("dm") = "127.0.0.1"
        request.Cookies.Add(cookie)
        HttpContext.Current = New HttpContext(request, New HttpResponse(New StringWriter()))
        Dim permissions As New Hashtable From {{"Edit", True}, {"InMembership", inMembership}}
        RequestCache(Of Hashtable).Insert("SitePermission_" & userId & "_0_1033_folder", "eksiteGetPermissions", permissions)
    End Sub

    Private Shared Function ImageItem(ByVal status As String) As EkWebMenuObjInfo
        Dim item As New EkWebMenuObjInfo()
        item.ControlId = "Image1"
        item.ObjectUniqueId = "Image1"
        item.ObjectStatus = status
        item.DisplayType = New EkWebMenuDisplays()
        item.DisplayType.DisplayType = item.DisplayType.Image
        Return item
    End Function

    ''' <summary>The editors menu that the site's toolbar manager gives for an image.</summary>
    Public Function Markup(ByVal userId As Long, ByVal inMembership As Boolean, ByVal status As String) As String
        BeginRequest(userId, inMembership)
        Return ApiServiceFactory.Get(Of IToolBarManager)().GetToolbarMarkup(ImageItem(status))
    End Function

    ''' <summary>The UX menu's name, then each item as "name|onclick|href".</summary>
    Public Function Data(ByVal status As String) As String()
        BeginRequest(5, False)
        Dim toolbar As ToolbarData = ApiServiceFactory.Get(Of IToolBarManager)().GetToolbarData(ImageItem(status))
        Dim found As New List(Of String) From {toolbar.Name}
        For Each item As ToolbarData In toolbar.Items
            found.Add(item.Name & "|" & item.OnClick & "|" & item.Href)
        Next
        Return found.ToArray()
    End Function

    Private Shared Function ImageMenu(ByVal status As String) As EkWebMenu
        BeginRequest(5, False)
        Dim menu As New EkWebMenu(ObjectFactory.GetRequestInfoProvider().GetRequestInformation())
        DirectCast(menu.DisplayType, EkWebMenuDisplays).DisplayType = DirectCast(menu.DisplayType, EkWebMenuDisplays).Image
        DirectCast(menu.ObjectInformation, EkWebMenuObjInfo).ObjectStatus = status
        DirectCast(menu.ObjectInformation, EkWebMenuObjInfo).ObjectPath = "/uploads/a.png"
        Return menu
    End Function

    ''' <summary>The full menu (table cells) around the item's markup.</summary>
    Public Function Table(ByVal status As String) As String
        Dim menu As EkWebMenu = ImageMenu(status)
        menu.MenuType = "0"
        menu.MenuContent.Append("<p>item</p>")
        Return menu.RenderLegacy()
    End Function

    ''' <summary>The buttons' texts LegacyMenuConfig puts into the caller's collection, then LegacyMenu's table.</summary>
    Public Function Legacy(ByVal status As String) As String()
        Dim menu As EkWebMenu = ImageMenu(status)
        Dim buttons As Collection = menu.LegacyMenuConfig(New Collection(), 12)
        Dim found As New List(Of String)
        For Each button As EkWebMenuButton In buttons
            found.Add(button.AltText)
        Next
        found.Add(menu.LegacyMenu(buttons, 12))
        Return found.ToArray()
    End Function
End Class
