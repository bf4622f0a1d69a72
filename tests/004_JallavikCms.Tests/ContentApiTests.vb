Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Xsl
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Xunit

''' <summary>ContentAPI's helpers, the content search condition and the blog editors' XML-RPC answers.</summary>
Public Class ContentApiTests

    ''' <summary>A ContentAPI over the site that ObjectFactory's container gives, as CommonApi's tests make theirs.</summary>
    Private Shared Function NewContentApi() As ContentAPI
        ' Registers the site mapping through the shared module before ContentAPI is built, so it
        ' takes the same request source as CommonApi.
        ApiSite.NewApi()
        Return New ContentAPI()
    End Function

    Private Shared Function Request() As EkRequestInformation
        Dim ri As New EkRequestInformation()
        ' The connection string points at a host under the reserved .invalid domain with a
        ' one-second timeout, so any database call fails quickly instead of reaching a server.
        ri.SetConnectionStringSettings(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        ri.SitePath = "/site/"
        Return ri
    End Function

    <Fact>
    Public Sub ContentSearchConditionTakesOnlyContentVariables()
        Dim condition As New ContentSearchCondition()
        condition.setVariable = "Content.Title"
        Assert.Equal("Content.Title", condition.setVariable)
        condition.setVariable = "CustomProperties.Region"
        Assert.Equal("CustomProperties.Region", condition.setVariable)
        ' A name with an unlisted prefix, a bare name with no prefix, and Nothing are all refused
        ' with the same message.
        For Each refused As Object In New Object() {"users.username", "title", Nothing}
            Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() condition.setVariable = refused)
            Assert.Equal("invalid variable specified", ex.Message)
        Next
        ' A refused value leaves the last accepted variable in place.
        Assert.Equal("CustomProperties.Region", condition.setVariable)
    End Sub

    <Fact>
    Public Sub UrlStringReplacesDropsAndKeepsQueryParameters()
        Dim api As ContentAPI = NewContentApi()
        Dim params As New NameValueCollection From {{"g", "5"}, {"page", "2"}, {"q", "a b"}}
        ' A name already in the query (any case) moves to the end under the name given with its new value, or goes with an empty one; the rest stay; values are encoded.
        Assert.Equal("?g=5&q=a+b&f=7", api.geturlstring(New String() {"PAGE", "f"}, New String() {"", "7"}, params))
        ' Because matching ignores case, "G" replaces "g" and moves to the end, while page and q
        ' keep their order.
        Assert.Equal("?page=2&q=a+b&G=9", api.geturlstring(New String() {"G"}, New String() {"9"}, params))
        ' When every parameter is dropped, the result is an empty string, not a lone question
        ' mark.
        Assert.Equal("", api.geturlstring(New String() {"g", "page", "q"}, New String() {}, params))
    End Sub

    <Fact>
    Public Sub BreadcrumbLinksEveryNodeButThePageShown()
        Dim api As ContentAPI = NewContentApi()
        api.RequestInformationRef.SitePath = "/site/"
        Dim nodes() As SitemapPath = {
            New SitemapPath With {.Title = "Home", .Url = "/site/default.aspx", .Description = "Start"},
            Nothing,
            New SitemapPath With {.Title = "R&D", .Url = "about.aspx", .Description = ""}}
        ' The node whose URL, placed under SitePath, matches the page shown (about.aspx) is
        ' written as plain text. The Nothing node is skipped, and titles are HTML-encoded.
        Assert.Equal("<a target=""_self"" href=""/site/default.aspx"" title=""Start"">Home</a> &gt; R&amp;D",
                     api.RenderFolderBreadcrumbHtml(nodes, " &gt; ", True, "_self", False, "http://host/site/about.aspx"))
        ' With True as the fifth argument, nodes are separated by <br/> instead of the given
        ' separator. Because the page is other.aspx, both nodes are linked, and the relative URL
        ' is placed under the site path.
        Assert.Equal("<a target="""" href=""/site/default.aspx"" title=""Start"">Home</a><br/><a target="""" href=""/site/about.aspx"" title="""">R&amp;D</a>",
                     api.RenderFolderBreadcrumbHtml(nodes, " &gt; ", True, "", True, "/site/other.aspx"))
        ' With linking off, the titles are simply joined by the separator.
        Assert.Equal("Home / R&amp;D", api.RenderFolderBreadcrumbHtml(nodes, " / ", False, "", False, "/x"))
    End Sub

    <Fact>
    Public Sub BreadcrumbNodeWithAScriptUrlIsNotLinked()
        Dim api As ContentAPI = NewContentApi()
        Dim nodes() As SitemapPath = {New SitemapPath With {.Title = "Back", .Url = "javascript:history.back()", .Description = ""}}
        ' A javascript: URL gives the title alone, with no anchor, even though linking is on.
        Assert.Equal("Back", api.RenderFolderBreadcrumbHtml(nodes, " &gt; ", True, "_self", False, "/site/other.aspx"))
    End Sub

    <Fact>
    Public Sub ListFormatsPlaceTheFieldsByListType()
        Dim api As ContentAPI = NewContentApi()
        Dim item As New ContentBase With {.Id = 42, .Title = "News", .QuickLink = "/news.aspx", .ContentStatus = "A"}
        ' Each list type puts Id, Title and QuickLink at its own placeholder indexes: 5, 7 and 11
        ' for ListSummary, and 3, 5 and 9 for contentlist.
        Assert.Equal("42:News:/news.aspx", api.FormatOutput("{5}:{7}:{11}", "ListSummary", item))
        Assert.Equal("42:News:/news.aspx", api.FormatOutput("{3}:{5}:{9}", "contentlist", item))
        ' The directory type places only Id and Title, at 4 and 6.
        Assert.Equal("42:News", api.FormatOutput("{4}:{6}", "directory", item))
        ' An unknown list type gives an empty string whatever the format.
        Assert.Equal("", api.FormatOutput("{0}", "other", item))
    End Sub

    <Fact>
    Public Sub BlogEditorsGetXmlRpcAnswers()
        Dim post As New Content.Post With {.postid = "7", .title = "Hi", .dateCreated = New DateTime(2021, 3, 4, 5, 6, 7), .categories = New String() {"a", "b"}}
        ' Respond calls the function and wraps its result in an XML-RPC methodResponse, where an
        ' array of posts becomes an array of structs.
        Dim answer As XmlDocument = Content.Blog.Respond(Function() New Content.Post() {post})
        Dim struct As XmlNode = answer.SelectSingleNode("/methodResponse/params/param/value/array/data/value/struct")
        Assert.Equal("7", struct.SelectSingleNode("member[name='postid']/value/string").InnerText)
        ' The date is written in the compact form year, month, day, T, then hours, minutes and
        ' seconds.
        Assert.Equal("20210304T05:06:07", struct.SelectSingleNode("member[name='dateCreated']/value/dateTime.iso8601").InnerText)
        Assert.Equal(2, struct.SelectNodes("member[name='categories']/value/array/data/value/string").Count)
        ' True becomes the boolean 1, and a Long too large for an int is written in a string
        ' element.
        Assert.Equal("1", Content.Blog.Respond(Function() True).SelectSingleNode("//param/value/boolean").InnerText)
        Assert.Equal("12345678901", Content.Blog.Respond(Function() 12345678901L).SelectSingleNode("//param/value/string").InnerText)
    End Sub

    <Fact>
    Public Sub BlogEditorCallThatCannotSignInAnswersAFault()
        ' The request's database cannot be reached, so the sign-in cannot succeed. The answer is a
        ' fault with code 4 and a non-empty message, and it has no params element.
        Dim answer As XmlDocument = New Content.Blog(Request()).response_getRecentPosts("1", "editor", "secret", 5)
        Assert.Null(answer.SelectSingleNode("/methodResponse/params"))
        Assert.Equal("4", answer.SelectSingleNode("/methodResponse/fault/value/struct/member[name='faultCode']/value/int").InnerText)
        Assert.NotEmpty(answer.SelectSingleNode("/methodResponse/fault/value/struct/member[name='faultString']/value/string").InnerText)
    End Sub

    <Fact>
    Public Sub MessageTextLosesDisallowedTagsThatSpanLines()
        Dim api As ContentAPI = NewContentApi()
        Dim strip As MethodInfo = GetType(ContentAPI).GetMethod("StripUnwantedHTMLFromText", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The private method is reached through reflection. The div tag, whose attributes begin
        ' after a line break, is removed together with its closing tag, while the b tag named in
        ' the second argument stays.
        Assert.Equal("Hello <b>all</b>", strip.Invoke(api, New Object() {"<div" & vbLf & "class=""note"">Hello <b>all</b></div>", "b"}))
    End Sub

    <Fact>
    Public Sub FriendsListLinksOnlyUsersToAProfile()
        Dim api As ContentAPI = NewContentApi()
        Dim make As MethodInfo = GetType(ContentAPI).GetMethod("BookmarkXSLT", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim xsl As New XslCompiledTransform()
        ' The stylesheet text comes from the private BookmarkXSLT and is compiled as it stands.
        xsl.Load(New XmlTextReader(New System.IO.StringReader(CStr(make.Invoke(api, New Object() {5L, "uid", "flat list", "Taxonomy"})))))
        Dim data As New XmlDocument()
        data.LoadXml("<result><TaxonomyData><TaxonomyItems>" &
                     "<TaxonomyItemData><TaxonomyItemId>5</TaxonomyItemId><TaxonomyItemType>2</TaxonomyItemType><TaxonomyItemTitle>Ann</TaxonomyItemTitle></TaxonomyItemData>" &
                     "<TaxonomyItemData><TaxonomyItemId>9</TaxonomyItemId><TaxonomyItemType>7</TaxonomyItemType><TaxonomyItemTitle>Hikers</TaxonomyItemTitle></TaxonomyItemData>" &
                     "<TaxonomyItemData><TaxonomyItemId>12</TaxonomyItemId><TaxonomyItemType>1</TaxonomyItemType><TaxonomyItemTitle>News</TaxonomyItemTitle></TaxonomyItemData>" &
                     "</TaxonomyItems></TaxonomyData></result>")
        Dim output As New System.IO.StringWriter()
        xsl.Transform(data, Nothing, output)
        Dim page As New XmlDocument()
        ' The output is wrapped in one root element, so it parses even with several top-level
        ' anchors.
        page.LoadXml("<page>" & output.ToString() & "</page>")
        ' Only the item of type 2 gets a profile link.
        Assert.Equal("profiles.aspx?user=5", page.SelectSingleNode("//a[normalize-space(span)='Ann']/@href").Value)
        ' The items of types 7 and 1 get # as their target.
        Assert.Equal("#", page.SelectSingleNode("//a[normalize-space(span)='Hikers']/@href").Value)
        Assert.Equal("#", page.SelectSingleNode("//a[normalize-space(span)='News']/@href").Value)
    End Sub

    <Fact>
    Public Sub TopicViewedOutsideARequestDoesNothing()
        Dim api As ContentAPI = NewContentApi()
        api.TopicViewed(5)
        ' With no web request running, TopicViewed records nothing, so HasViewedTopic stays False.
        Assert.False(api.HasViewedTopic(5))
    End Sub

    <Fact>
    Public Sub CommunityContentCopyPutsBackTheLanguageTheRequestHad()
        Dim api As ContentAPI = NewContentApi()
        api.RequestInformationRef.OriginalLanguageId = 1033
        api.RequestInformationRef.ContentLanguage = 1036
        Assert.ThrowsAny(Of Exception)(Function() api.DistributeCommunityContent(5, 10, 2057))
        ' The copy fails because no database can be reached. ContentLanguage is still 1036, the
        ' value before the call, rather than the original 1033 or the 2057 passed in.
        Assert.Equal(1036, api.RequestInformationRef.ContentLanguage)
    End Sub

End Class
