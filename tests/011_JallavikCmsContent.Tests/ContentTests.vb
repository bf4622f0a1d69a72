Imports System.Reflection
Imports System.Xml
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Xunit

Public Class ContentTests

    ''' <summary>
    ''' Each test builds its own EkContent on a new default EkRequestInformation, so no test works
    ''' on an instance another test has used.
    ''' </summary>
    Private Shared Function NewContent() As EkContent
        Return New EkContent(New EkRequestInformation())
    End Function

    <Fact>
    Public Sub ContentHtmlIsCleanedIntoXhtml()
        ' The input has an uppercase P, unclosed br, img and p tags, a named entity é and an
        ' &nbsp;, so every kind of repair the test expects is exercised in one call.
        Dim xhtml As String = NewContent().ConvertHtmlContenttoXHTML("<P>Fish &amp; chips<br>caf&eacute; &nbsp;<img src=a.gif><p>two")
        Dim doc As New XmlDocument()
        ' The output has two sibling paragraphs, so it is wrapped in one root before loading;
        ' LoadXml throws on anything not well-formed, which makes the load itself part of the
        ' check.
        doc.LoadXml("<root>" & xhtml & "</root>")
        ' Two p elements means the uppercase P was lowercased and the trailing unclosed p was
        ' closed as well.
        Assert.Equal(2, doc.GetElementsByTagName("p").Count)
        Assert.Contains("<br />", xhtml)
        ' é is expected as the numeric reference &#233;, since plain XML knows no named HTML
        ' entities.
        Assert.Contains("&#233;", xhtml)
        Assert.Contains("<img src=""a.gif"" />", xhtml)
    End Sub

    <Fact>
    Public Sub RelativeLinksGetTheInsertedPathAndOthersStay()
        ' Three cases: a relative src with a space, an absolute URL, and an img with no src at
        ' all.
        Dim html As String = "<img src=""a b.gif""><img src=""http://x.org/y.gif""><img alt=""none"">"
        Dim result As String = NewContent().ModifyAttributeValue(html, "img", "src", "site/")
        ' Only the relative src changes: "a b.gif" gets the "site/" prefix and its space becomes
        ' an underscore, giving "site/a_b.gif".
        Assert.Equal("<img src=""site/a_b.gif""><img src=""http://x.org/y.gif""><img alt=""none"">", result)
    End Sub

    <Fact>
    Public Sub AFeedLinkWithSeveralQueryParametersStaysWellFormedXml()
        ' The query carries a raw "&", so the feed must escape it for LoadXml to succeed;
        ' InnerText then decodes it back to the plain URL.
        Dim rss As String = NewContent().GenerateRssForContents(Nothing, "/news/feed.aspx", "www.example.com", "id=5&LangType=1033")
        Dim doc As New XmlDocument()
        doc.LoadXml(rss)
        Assert.Equal("http://www.example.com/news/feed.aspx?id=5&LangType=1033", doc.SelectSingleNode("rss/channel/link").InnerText)
    End Sub

    <Fact>
    Public Sub LowercaseHexEscapesDecodeLikeUppercase()
        ' "%2f" and "%2F" must both decode to "/".
        Assert.Equal("a/b/c", NewContent().ConvertEscapes("a%2fb%2Fc"))
    End Sub

    <Fact>
    Public Sub AbsoluteAndAnchorHrefsStayAsTheyAre()
        Dim html As String = "<a href=""page.html"">p</a><a href=""http://x.org/a.html"">x</a><a href=""#top"">t</a>"
        Dim result As String = NewContent().ModifyAttributeValue(html, "a", "href", "site/")
        ' The relative href gets the prefix, while the absolute URL and the "#top" fragment are
        ' left unchanged.
        Assert.Equal("<a href=""site/page.html"">p</a><a href=""http://x.org/a.html"">x</a><a href=""#top"">t</a>", result)
    End Sub

    <Fact>
    Public Sub ADisallowedTagSpanningLinesIsStrippedFromAReply()
        ' A newline sits between the span's name and its attribute. With only b and i allowed, the
        ' span tags go but their text "b" stays.
        Dim reply As String = "a<span" & vbLf & "class=""x"">b</span><b>c</b>"
        Assert.Equal("ab<b>c</b>", NewContent().RemoveDisallowedTagsFromDiscussionReply(reply, "b,i"))
    End Sub

    ''' <summary>The names ObjectFactory loads the content, blog and forum strategies by resolve to 011's classes.</summary>
    <Theory>
    <InlineData("Jallavik.Cms.Content.CmsContentStrategy, Jallavik.Cms.Content", GetType(CmsContentStrategy))>
    <InlineData("Jallavik.Cms.Content.CmsBlogStrategy, Jallavik.Cms.Content", GetType(CmsBlogStrategy))>
    <InlineData("Jallavik.Cms.Content.CmsForumStrategy, Jallavik.Cms.Content", GetType(CmsForumStrategy))>
    Public Sub StrategiesLoadByTheNamesObjectFactoryGives(ByVal typeName As String, ByVal expected As Type)
        ' LoadStrategy is private, static and generic, so it is reached by reflection and closed
        ' over Object; IsType then checks the runtime type of the instance returned.
        Dim load As MethodInfo = GetType(ObjectFactory).GetMethod("LoadStrategy", BindingFlags.NonPublic Or BindingFlags.Static).MakeGenericMethod(GetType(Object))
        Assert.IsType(expected, load.Invoke(Nothing, New Object() {typeName}))
    End Sub

    <Fact>
    Public Sub ContentInAMemberWorkspaceFolderIsScopedToThatMember()
        ' The folder "/Workspace/12_u/Documents/" carries the member id 12 that the activity is
        ' expected to be scoped to.
        Dim data As New ContentData() With {.Id = 7, .ContType = 1, .Path = "/Workspace/12_u/Documents/"}
        Dim getActivity As MethodInfo = GetType(CmsContentStrategy).GetMethod("GetContentActivity", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim activity As Activity.ActivityData = CType(getActivity.Invoke(New CmsContentStrategy(), New Object() {data, New EkRequestInformation()}), Activity.ActivityData)
        Assert.Equal(12L, activity.ScopeObjectId)
        ' With content type 1 in such a folder, the activity type is expected to be 11.
        Assert.Equal(11L, activity.ActivityTypeId)
    End Sub

    <Fact>
    Public Sub MenuAncestorReadPutsBackTheLanguageTheRequestHad()
        Dim ri As New EkRequestInformation()
        ri.OriginalLanguageId = 1033
        ri.ContentLanguage = 1036
        ' There is no database, so the read is expected to throw. The assertion after it checks
        ' that the language 1036 is put back even on that failure, and is not left at 2057.
        Assert.ThrowsAny(Of Exception)(Function() New EkContent(ri).GetMenusForAncestor(5, 2057))
        Assert.Equal(1036, ri.ContentLanguage)
    End Sub

    <Fact>
    Public Sub FieldRemovedFromTheListIsUnassignedEvenWhenAnotherIdStartsWithIt()
        ' "Assigned_1" is dropped from the list while "Assigned_12", which starts with it, stays;
        ' a prefix match would confuse the two, so the only expected id is the Long 1.
        Dim removed As ArrayList = NewContent().UnAssignedFields("Assigned_1 Assigned_12", "Assigned_12")
        Assert.Equal(New Object() {1L}, removed.ToArray())
    End Sub

    <Fact>
    Public Sub SitemapListWritesNoClosingTagsForSkippedLevels()
        Dim team As New WebsiteMap() With {.Title = "Team", .Url = "/team"}
        Dim about As New WebsiteMap() With {.Title = "About", .Url = "/about", .childrenNodes = New WebsiteMap() {team}}
        Dim home As New WebsiteMap() With {.Title = "Home", .Url = "/", .childrenNodes = New WebsiteMap() {about}}
        ' With these arguments Home itself is not written. Each written level opens one ul and
        ' closes it once, so no closing tag appears for the level that was skipped.
        Dim html As String = NewContent().GetWebsiteMapListHTML(home, False, 0, 1, 0)
        Assert.Equal("<ul><li><a href=""/about"" title="""">About</a><ul><li><a href=""/team"" title="""">Team</a></li></ul></li></ul>", html)
    End Sub

    <Fact>
    Public Sub RawSitemapMarksTheChildNodeOfThePageActive()
        Dim about As New WebsiteMap() With {.Title = "About", .Url = "/about"}
        Dim home As New WebsiteMap() With {.Title = "Home", .Url = "/", .childrenNodes = New WebsiteMap() {about}}
        ' The page URL ends in "/about", matching About's Url, so About's node carries
        ' active="true".
        Dim xml As String = NewContent().GetWebsiteMapRawXML(home, False, 0, 0, 0, "", True, "http://x/about")
        Assert.Contains("<node active=""true""><title>About</title>", xml)
    End Sub

    <Fact>
    Public Sub MediaMarkupSpanningLinesStaysOneScriptString()
        Dim xml As String = "<root><MediaPlayer player=""flash""><p>Watch the clip" & vbLf & "or download it.</p></MediaPlayer><MediaPlayer player=""wmv""><p>Play</p></MediaPlayer><MediaPlayer player=""MediaPlaceHolder""><p>Pick a player</p></MediaPlayer></root>"
        Dim html As String = NewContent().CreateMultimediaSnippetHtml(xml, 5, False)
        ' The newline inside the flash paragraph is expected as the escape \n, keeping the var
        ' assignment a single-quoted JavaScript string on one line.
        Assert.Contains(" var flash_object = '<p>Watch the clip\nor download it.</p>';", html)
    End Sub

End Class
