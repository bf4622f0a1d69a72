Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Web.Configuration
Imports System.Reflection
Imports System.Web.Security
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Microsoft.Practices.Unity
Imports Xunit

''' <summary>
''' The API objects read their request from ObjectFactory's container, whose site is 041's EkSite (as
''' in the site's Web.config); no configuration file is read here (under Mono, loading System.Web
''' hands ConfigurationManager to the web configuration system), so the request has no connection
''' string and no database is reached.
''' </summary>
Friend Module ApiSite

    ''' <summary>
    ''' The mapping is registered before the constructor runs, because the new object takes its
    ''' request from the container. Registering it again on every call means no test depends on
    ''' another having run first.
    ''' </summary>
    Friend Function NewApi() As CommonApi
        ObjectFactory.Container.UnityContainer.RegisterType(Of Jallavik.Cms.Settings.ISite, Jallavik.Cms.Site.EkSite)()
        Return New CommonApi()
    End Function

    ''' <summary>The request information of a provider's own API object (a private field).</summary>
    Friend Function RequestOf(ByVal provider As Object, ByVal field As String) As EkRequestInformation
        ' Reflection reads the named non-public instance field, casts it to CommonApi and returns
        ' that object's request, so a test can read or change the request the provider itself
        ' uses. A field name that does not exist makes GetField return Nothing, and the call then
        ' fails.
        Return CType(provider.GetType().GetField(field, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(provider), CommonApi).RequestInformationRef
    End Function

End Module

''' <summary>
''' The date selector, CommonApi's URL helpers and the membership provider. The
''' personalization provider derives from System.Web's PersonalizationProvider, which Mono's System.Web
''' lacks, so it cannot be loaded (or tested) under Mono.
''' </summary>
Public Class CommonApiTests

    ''' <summary>
    ''' RoundMinutes moves the minute to the nearest multiple of the increment and leaves the
    ''' seconds as they were; an increment of 60 is refused rather than rounded.
    ''' </summary>
    <Fact>
    Public Sub DateSelectorRoundsMinutesToTheNearestIncrement()
        Dim ri As New EkRequestInformation()
        ri.UserCulture = 1033
        Dim selector As New EkDTSelector(ri)
        ' 7 is nearer 5 than 10, so 10:07:30 drops to 10:05 and its 30 seconds stay.
        Assert.Equal(New DateTime(2020, 5, 1, 10, 5, 30), selector.RoundMinutes(New DateTime(2020, 5, 1, 10, 7, 30), 5))
        ' 8 is nearer 10 than 5, so the minute rounds up.
        Assert.Equal(New DateTime(2020, 5, 1, 10, 10, 0), selector.RoundMinutes(New DateTime(2020, 5, 1, 10, 8, 0), 5))
        ' 58 rounds to 60, which carries into the hour, so 10:58 becomes 11:00.
        Assert.Equal(New DateTime(2020, 5, 1, 11, 0, 0), selector.RoundMinutes(New DateTime(2020, 5, 1, 10, 58, 0), 5))
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Function() selector.RoundMinutes(DateTime.Now, 60))
        ' The message starts with the method's own tag, so the refusal comes from RoundMinutes
        ' itself.
        Assert.StartsWith("[EkDtSelector->pRoundMinutes]", refused.Message)
    End Sub

    <Fact>
    Public Sub CommonApiJoinsPathsAndQualifiesUrls()
        Dim api As CommonApi = NewApi()
        ' The slash ending the base and the slash starting the path collapse into one.
        Assert.Equal("/site/img/a.gif", api.QualifyURL("/site/", "/img/a.gif"))
        ' Spaces at the ends of both parts are trimmed, and the missing slash between them is
        ' added.
        Assert.Equal("/site/img", api.QualifyURL(" /site", "img "))
        ' With a backslash base and backslash path the join uses a backslash, so file system paths
        ' are joined as well.
        Assert.Equal("C:\site\img\a.gif", api.QualifyURL("C:\site", "img/a.gif".Replace("/", "\")))
        ' A path that already carries a scheme comes back unchanged, and the base is ignored.
        Assert.Equal("http://cdn.example.com/a.gif", api.QualifyURL("/site/", "http://cdn.example.com/a.gif"))
        ' A Nothing base gives back the path alone.
        Assert.Equal("img", api.QualifyURL(Nothing, "img"))

        api.RequestInformationRef.HostUrl = "www.example.com"
        api.RequestInformationRef.HostPort = "8443"
        api.RequestInformationRef.HttpsProtocol = "ON"
        ' HttpsProtocol "ON" gives https, and port 8443 is written after the host.
        Assert.Equal("https://www.example.com:8443/site/page.aspx", api.FullyQualifyURL("/site/page.aspx"))
        api.RequestInformationRef.HostPort = "80"
        api.RequestInformationRef.HttpsProtocol = "off"
        ' Port 80 with HttpsProtocol "off" gives plain http, and the port is left out.
        Assert.Equal("http://www.example.com/site/page.aspx", api.FullyQualifyURL("/site/page.aspx"))

        ' QualifyUrlForServerTransfer compares each URL against this SitePath.
        api.SitePath = "/site/"
        ' A page under the site path stays relative, with its query kept.
        Assert.Equal("/site/page.aspx?id=5", api.QualifyUrlForServerTransfer("/site/page.aspx?id=5"))
        ' A page outside the site path is made absolute with the host set above.
        Assert.Equal("http://www.example.com/other/page.aspx", api.QualifyUrlForServerTransfer("/other/page.aspx"))
        ' The .png file under the site path gives an empty string.
        Assert.Equal("", api.QualifyUrlForServerTransfer("/site/image.png"))
    End Sub

    ''' <summary>
    ''' Initialize is given only a name and a description. The password rules asserted after it hold
    ''' with no other settings passed in the collection.
    ''' </summary>
    <Fact>
    Public Sub MembershipProviderTakesItsNameFromTheConfigurationAndKeepsItsPasswordRules()
        NewApi()
        Dim provider As New JallavikMembershipProvider()
        provider.Initialize("SiteMembers", New NameValueCollection From {{"description", "Members of the site"}})
        Assert.Equal("SiteMembers", provider.Name)
        Assert.Equal("Members of the site", provider.Description)

        Assert.True(provider.EnablePasswordReset)
        Assert.False(provider.EnablePasswordRetrieval)
        Assert.Equal("Not Supported", provider.GetPassword("someone", "answer"))
        Assert.False(provider.RequiresQuestionAndAnswer)
        Assert.False(provider.ChangePasswordQuestionAndAnswer("someone", "pw", "q", "a"))
        Assert.True(provider.RequiresUniqueEmail)
        Assert.Equal(MembershipPasswordFormat.Encrypted, provider.PasswordFormat)
        ' The lockout limit equals LoginAttempts on the request of the provider's own user API,
        ' which is reached through its m_refUserApi field.
        Assert.Equal(RequestOf(provider, "m_refUserApi").LoginAttempts, provider.MaxInvalidPasswordAttempts)
    End Sub

    ''' <summary>
    ''' With no connection string the user store refuses the sign-in. ValidateUser answers False
    ''' instead of throwing, and it keeps a Generic error and a message until ClearError resets the
    ''' type to None.
    ''' </summary>
    <Fact>
    Public Sub MembershipSignInThatTheUserStoreRefusesIsNotValidAndKeepsTheError()
        NewApi()
        Dim provider As New JallavikMembershipProvider()
        Assert.False(provider.ValidateUser("someone", "secret"))
        Assert.Equal(JallavikMembershipProvider.EnumErrorType.Generic, provider.ErrorType)
        Assert.NotEqual("", provider.ErrorMessage)
        provider.ClearError()
        Assert.Equal(JallavikMembershipProvider.EnumErrorType.None, provider.ErrorType)
    End Sub

    ''' <summary>
    ''' Each lookup fails because no database can be reached. After every failure, the CallerId set
    ''' on the provider's request is 42 again, whether the user is given by name or by a Long key
    ''' passed as Object.
    ''' </summary>
    <Fact>
    Public Sub MembershipLookupsThatTheUserStoreRefusesGiveTheCallerBack()
        NewApi()
        Dim provider As New JallavikMembershipProvider()
        Dim request As EkRequestInformation = RequestOf(provider, "m_refUserApi")
        request.CallerId = 42
        Assert.ThrowsAny(Of Exception)(Function() provider.DeleteUser("someone", False))
        Assert.Equal(42L, request.CallerId)
        Assert.ThrowsAny(Of Exception)(Function() provider.GetUser("someone", False))
        Assert.Equal(42L, request.CallerId)
        Assert.ThrowsAny(Of Exception)(Function() provider.GetUser(CObj(7L), False))
        Assert.Equal(42L, request.CallerId)
    End Sub

    ''' <summary>A form that uploads the file under the name given, sent by the browser as a PNG image.</summary>
    Private Shared Function Upload(ByVal fileName As String) As Object
        ' Builds a multipart body with the boundary XyZ and one part in the field named upload.
        ' The part is declared as image/png but carries a short markup text, and only the file
        ' name changes between calls.
        Return System.Text.Encoding.UTF8.GetBytes("--XyZ" & vbCrLf & "Content-Disposition: form-data; name=""upload""; filename=""" & fileName & """" & vbCrLf & "Content-Type: image/png" & vbCrLf & vbCrLf & "<b>x</b>" & vbCrLf & "--XyZ--" & vbCrLf)
    End Function

    <Fact>
    Public Sub TheFileFacadeSavesNoUploadOfATypeTheCallerDoesNotAccept()
        NewApi()
        ' A new folder under the temp path, named with a GUID, keeps runs apart. The Finally block
        ' removes it with its contents even when an assertion fails.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ekfileio-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Try
            Dim errorCode As Object = Nothing
            ' The .aspx name is refused even though the part claims image/png. The result is the
            ' error text, error code 107, and no file written.
            Assert.Equal("Error: File type not accepted.", New API.FileIO().SaveFile(Upload("page.aspx"), "upload", folder, errorCode, Nothing, "image/png, image/gif"))
            Assert.Equal(107, CInt(errorCode))
            Assert.False(IO.File.Exists(IO.Path.Combine(folder, "page.aspx")))
            ' The same body under a .png name is saved even though its bytes are not an image. The
            ' method returns the saved name and sets the error code back to 0.
            Assert.Equal("note.png", New API.FileIO().SaveFile(Upload("note.png"), "upload", folder, errorCode, Nothing, "image/png, image/gif"))
            Assert.Equal(0, CInt(errorCode))
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheFileFacadesSizeQueryDeletesNoFileOfTheSameName()
        NewApi()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ekfileio-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "note.png"), "kept")
        Try
            Dim errorCode As Object = Nothing
            ' With the last argument True, the call returns 8, which matches the eight bytes of
            ' the part's content. The file already in the folder still reads "kept" afterwards,
            ' even though "overwrite" was passed.
            Assert.Equal(8, CInt(New API.FileIO().SaveFile(Upload("note.png"), "upload", folder, errorCode, "overwrite", "", "", "", "", True)))
            Assert.Equal("kept", IO.File.ReadAllText(IO.Path.Combine(folder, "note.png")))
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheSiteNamesTheProvidersAndTheObjectsCommonApiResolves()
        ' The path climbs five levels from the test output folder to the site project's
        ' Web.config, so this test depends on the repository layout. OpenMappedExeConfiguration
        ' then reads that file directly.
        Dim webConfig As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"))
        Dim configuration As Configuration = ConfigurationManager.OpenMappedExeConfiguration(New ExeConfigurationFileMap With {.ExeConfigFilename = webConfig}, ConfigurationUserLevel.None)

        Dim membership As MembershipSection = CType(configuration.GetSection("system.web/membership"), MembershipSection)
        Dim member As ProviderSettings = membership.Providers(membership.DefaultProvider)
        ' Type.GetType with True throws when the configured type cannot be loaded, instead of
        ' returning Nothing.
        Assert.Equal(GetType(JallavikMembershipProvider), Type.GetType(member.Type, True))
        ' As in the other membership tests, the container mapping is registered before the
        ' provider is created.
        NewApi()
        Dim provider As MembershipProvider = CType(Activator.CreateInstance(Type.GetType(member.Type)), MembershipProvider)
        provider.Initialize(member.Name, member.Parameters)
        ' The name comes from the configured provider entry that Initialize received.
        Assert.Equal("JallavikMembershipProvider", provider.Name)

        Dim webParts As WebPartsSection = CType(configuration.GetSection("system.web/webParts"), WebPartsSection)
        Dim parts As ProviderSettings = webParts.Personalization.Providers(webParts.Personalization.DefaultProvider)
        ' Only the configured type string is compared. It is built from CommonApi's assembly name,
        ' so the check follows that assembly if it is renamed.
        Assert.Equal("Jallavik.Cms.JallavikPersonalizationProvider, " & GetType(CommonApi).Assembly.GetName().Name, parts.Type)
        Assert.Equal("Jallavik.DbConnection", parts.Parameters("connectionStringName"))

        ' The objects CommonApi takes from ObjectFactory's container: each registration maps its interface to a class of it.
        Dim registrations = XDocument.Load(webConfig).Descendants().Where(Function(e) e.Name.LocalName = "register" AndAlso e.Attribute("name") Is Nothing).GroupBy(Function(e) CStr(e.Attribute("type")).Split(","c)(0)).ToDictionary(Function(g) g.Key, Function(g) CStr(g.First().Attribute("mapTo")))
        ' The dictionary built above keys each unnamed register element by its type name without
        ' the assembly part. When an interface is registered more than once, the first mapTo is
        ' kept.
        For Each contract As Type In {GetType(Jallavik.Cms.Settings.ISite), GetType(Jallavik.Cms.Community.ITag), GetType(Jallavik.Cms.Community.ICommunityGroup)}
            ' A contract with no unnamed registration makes the dictionary lookup throw. The
            ' contract's name is given as the assertion message so a failure shows which one
            ' broke.
            Assert.True(contract.IsAssignableFrom(Type.GetType(registrations(contract.FullName), True)), contract.FullName)
        Next
    End Sub

    ''' <summary>A blog page's API, which hands its own values to the blog roll as a blog control does.</summary>
    Private Class BlogPageApi
        Inherits CommonApi

        Public Function BlogRollWith(ByVal roll As BlogRoll, ByVal externalValues As String) As String
            ' GetBlogRoll is called from inside a subclass. The extra query values travel in a
            ' Hashtable under the key ExternalQuerystringValues, which is how a blog control hands
            ' them over.
            Return GetBlogRoll(roll, 1, New Hashtable From {{"ExternalQuerystringValues", externalValues}})
        End Function
    End Class

    <Fact>
    Public Sub RecentPostsWithNoCountLinkEveryPostLoaded()
        Dim api As CommonApi = NewApi()
        Dim blog As New BlogData()
        blog.Content = {New BlogPostData With {.Title = "First", .QuickLink = "blog.aspx?id=1"}, New BlogPostData With {.Title = "Second", .QuickLink = "blog.aspx?id=2"}}
        ' A count of 0 puts no limit on the posts, so both loaded posts are linked.
        Dim all As String = api.GetBlogRecentPosts(blog, 5, 0)
        Assert.Contains("<a href=""blog.aspx?id=1"" class=""blogrecentlink"">First</a>", all)
        Assert.Contains("<a href=""blog.aspx?id=2"" class=""blogrecentlink"">Second</a>", all)
        ' A count of 1 links only the first post.
        Dim one As String = api.GetBlogRecentPosts(blog, 5, 1)
        Assert.Contains(">First</a>", one)
        Assert.DoesNotContain(">Second</a>", one)
    End Sub

    <Fact>
    Public Sub BlogRollLinksKeepTheLettersAtTheEndsOfTheExtraValues()
        NewApi()
        Dim roll As New BlogRoll()
        roll.Items = {New BlogRollItem With {.URL = "http://example.com/", .LinkName = "Example"}}
        ' The extra values begin with an encoded ampersand. The link drops that leading &amp;,
        ' joins the rest to the URL with a question mark, and keeps the last letters of the final
        ' value intact.
        Assert.Contains("href=""http://example.com/?sort=name&amp;view=map""", New BlogPageApi().BlogRollWith(roll, "&amp;sort=name&amp;view=map"))
    End Sub

End Class
