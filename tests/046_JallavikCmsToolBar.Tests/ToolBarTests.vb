Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A domain configured from 029's Web.config, its request information provider the tests' one (no
''' HTTP request or SQL Server is here).
''' </summary>
Public Class SiteDomain
    Implements IDisposable

    Private ReadOnly domain As AppDomain
    Private ReadOnly configFile As String
    Public ReadOnly Probe As SiteProbe

    Public Sub New()
        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        Dim webConfig As String = File.ReadAllText(Path.Combine(baseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"))
        Const siteProvider As String = "mapTo=""Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory"""
        Assert.Contains(siteProvider, webConfig)
        configFile = Path.Combine(Path.GetTempPath(), "046-site-" & Guid.NewGuid().ToString("N") & ".config")
        File.WriteAllText(configFile, webConfig.Replace(siteProvider, "mapTo=""" & GetType(TestRequestInfo).AssemblyQualifiedName & """"))
        domain = AppDomain.CreateDomain("site", Nothing, New AppDomainSetup With {.ApplicationBase = baseDirectory, .ConfigurationFile = configFile})
        Probe = DirectCast(domain.CreateInstanceAndUnwrap(GetType(SiteProbe).Assembly.FullName, GetType(SiteProbe).FullName), SiteProbe)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppDomain.Unload(domain)
        File.Delete(configFile)
    End Sub
End Class

Public Class ToolBarTests
    Implements IClassFixture(Of SiteDomain)

    Private Const Icons As String = "/site/WorkArea/images/ui/icons/"
    Private ReadOnly site As SiteProbe

    Public Sub New(ByVal fixture As SiteDomain)
        site = fixture.Probe
    End Sub

    ''' <summary>
    ''' The site's toolbar manager (IToolBarManager from 029's Web.config) gives the editors menu of
    ''' an image to edit: the toolbar script, then a hidden list of the image's button and the
    ''' generic ones (work area, log out), each a popup command; no border toggle.
    ''' </summary>
    <Fact>
    Public Sub TheEditorsMenuListsTheItemsButtonThenTheGenericOnes()
        Dim markup As String = site.Markup(5, False, "2")

        Assert.StartsWith("<script type=""text/javascript"" src=""/site/WorkArea/java/webtoolbar.js""></script>", markup)
        Assert.Contains("class=""JallavikEditorsMenu"" style=""display:none;"">", markup)
        Dim items As List(Of String) = Regex.Matches(markup, "<li>.*?</li>").Cast(Of Match)().Select(Function(m) m.Value).ToList()
        Assert.Equal(3, items.Count)
        Assert.Equal("<li><a href=""#"" onclick=""javascript:EkEditImage('');return false;""><img src=""" & Icons & "pencil.png"" alt=""btn add image"" title=""btn add image"" /><span>btn add image</span></a></li>", items(0))
        Assert.Contains("onclick=""javascript:EkTbWebMenuPopUpWindow('/site/WorkArea/workarea.aspx?page=content.aspx&action=ViewContentByCategory&folder_id=0&LangType=1033', 'Admin400', 900,580, 1, 1);return false;""><img src=""" & Icons & "wrenchOrange.png""", items(1))
        Assert.Contains("onclick=""javascript:EkTbWebMenuPopUpWindow('/site/WorkArea/login.aspx?action=logout', 'Login', 250, 190, 0, 0);return false;""><img src=""" & Icons & "lockGo.png""", items(2))
        Assert.DoesNotContain("btn Hide Borders", markup)
    End Sub

    ''' <summary>
    ''' The UX menu's data: named for the control, an item a button with its script or link (the
    ''' links open a new window), and no border toggle.
    ''' </summary>
    <Fact>
    Public Sub TheUxMenuDataNamesTheControlAndItsItemsLinks()
        Dim data As String() = site.Data("2")

        Assert.Equal(New String() {
            "Image1",
            "btn add image|EkEditImage('');return false;|",
            "workarea page title|window.open(this.href);return false;|/site/WorkArea/workarea.aspx?page=content.aspx&action=ViewContentByCategory&folder_id=0&LangType=1033",
            "generic logout msg|window.open(this.href);return false;|/site/WorkArea/login.aspx?action=logout"}, data)
    End Sub

    ''' <summary>
    ''' No toolbar without a signed-in user, nor for a membership user: the item's markup alone.
    ''' </summary>
    <Fact>
    Public Sub OnlyASignedInUserOutsideMembershipGetsTheToolbar()
        Assert.Equal("", site.Markup(0, False, "2"))
        Assert.Equal("", site.Markup(5, True, "2"))
    End Sub

    ''' <summary>
    ''' The full menu: the border bars in the border colour, the buttons as table cells, and the
    ''' item's markup in the menu's base.
    ''' </summary>
    <Fact>
    Public Sub TheFullMenuPutsTheButtonsInCellsAroundTheItem()
        Dim markup As String = site.Table("1")

        Assert.Contains("BACKGROUND-COLOR: Green; position: absolute; top: 0px; left: 0px; width: 3px;", markup)
        Assert.Contains("<tr><td style=""color: black;text-decoration: none;"" onmouseover=""this.style.backgroundColor='#ffff33';"" onmouseout=""this.style.backgroundColor='transparent';""><a style=""color: black;text-decoration: none;"" href=""Javascript://"" onclick=""javascript:EkDoneEditImage('/uploads/a.png');return false;""><img src=""" & Icons & "bordersOff.png"" alt=""btn Hide Edit Image"" title=""btn Hide Edit Image"" border=""0""/></a></td><td ", markup)
        Assert.Matches("<div id=""EkTbBase_[0-9a-f]{32}"" [^>]*>\s*<p>item</p>", markup)
    End Sub

    ''' <summary>
    ''' The legacy menu calls: the configuration puts the menu's buttons into the caller's
    ''' collection, the menu makes a table cell of each.
    ''' </summary>
    <Fact>
    Public Sub TheLegacyMenuCollectsTheButtonsAndTabulatesThem()
        Dim found As String() = site.Legacy("3")

        Assert.Equal(New String() {"btn Edit Image", "workarea page title", "generic logout msg", "btn Hide Borders"}, found.Take(4).ToArray())
        Assert.StartsWith("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"" style=""border: 3px solid Green;""><tr>", found(4))
        Assert.Equal(4, Regex.Matches(found(4), "<img ").Count)
        Assert.EndsWith("</tr></table>", found(4))
    End Sub
End Class
