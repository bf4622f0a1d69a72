Imports System.Configuration
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Jallavik.Cms.Activity
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Settings.UrlAliasing
Imports Jallavik.Cms.Settings.UrlAliasing.DataObjects
Imports Microsoft.Practices.Unity
Imports Xunit

''' <summary>
''' An interface answered by name: each call returns what Answers gives for its method name
''' (Nothing for the others), so a test hands ObjectFactory only the members the job calls.
''' </summary>
Friend Class Answering
    Inherits RealProxy

    ''' <summary>
    ''' Method name to return value; any name missing from the table returns Nothing.
    ''' </summary>
    Private ReadOnly m_answers As Dictionary(Of String, Object)

    Private Sub New(ByVal type As Type, ByVal answers As Dictionary(Of String, Object))
        MyBase.New(type)
        m_answers = answers
    End Sub

    ''' <summary>
    ''' The only way in: wraps an Answering proxy for interface T and casts its transparent proxy to
    ''' T.
    ''' </summary>
    Public Shared Function Make(Of T)(ByVal answers As Dictionary(Of String, Object)) As T
        Return CType(New Answering(GetType(T), answers).GetTransparentProxy(), T)
    End Function

    ''' <summary>
    ''' The answer is looked up by method name alone, so overloads share one answer and arguments
    ''' are ignored. TryGetValue leaves answer Nothing for unknown names. The ReturnMessage carries
    ''' no out arguments.
    ''' </summary>
    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        Dim methodCall As IMethodCallMessage = CType(msg, IMethodCallMessage)
        Dim answer As Object = Nothing
        m_answers.TryGetValue(methodCall.MethodName, answer)
        Return New ReturnMessage(answer, Nothing, 0, methodCall.LogicalCallContext, methodCall)
    End Function
End Class

''' <summary>
''' The site settings come from EkSiteRW's shared table (filled here) and the request's services
''' from ObjectFactory's container, so no database or site is reached.
''' </summary>
<Collection("site settings")>
Public Class UserTests

    Private Shared Function Request() As EkRequestInformation
        Dim ri As New EkRequestInformation()
        ' The host cannot be reached and the timeout is one second, so any real database access
        ' fails quickly.
        ri.SetConnectionStringSettings(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        ri.SitePath = "/site/"
        Return ri
    End Function

    ''' <summary>
    ''' Overwrites EkSiteRW's private shared table. It is static state, which is why this class and
    ''' LicenceKeyRuleTests share the "site settings" collection, so xUnit runs them one after the
    ''' other.
    ''' </summary>
    Private Shared Sub SiteSettings(ByVal adAuthentication As Integer, ByVal adIntegration As Boolean)
        Dim settings As New Hashtable()
        settings("LicKey") = "unverified"
        settings("ADAuthentication") = adAuthentication
        settings("ADIntegration") = adIntegration
        GetType(EkSiteRW).GetField("m_Shared_SiteVariables", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, settings)
    End Sub

    Private Shared Function Formatter(ByVal ParamArray users As UserData()) As UserMessageFormatter
        Dim ri As EkRequestInformation = Request()
        Dim container As IUnityContainer = ObjectFactory.Container.UnityContainer
        ' The three proxies go into ObjectFactory's shared container on every call, so the
        ' registrations made for the current test are the latest ones.
        container.RegisterInstance(Of IRequestInfoProvider)(Answering.Make(Of IRequestInfoProvider)(New Dictionary(Of String, Object) From {{"GetRequestInformation", ri}}))
        container.RegisterInstance(Of IAliasSettingsManager)(Answering.Make(Of IAliasSettingsManager)(New Dictionary(Of String, Object) From {
            {"Get", New AliasSettings() With {.IsAliasingEnabled = True, .IsUserAliasingEnabled = True}}}))
        container.RegisterInstance(Of IAliasManager)(Answering.Make(Of IAliasManager)(New Dictionary(Of String, Object) From {
            {"GetAlias", New AliasData() With {.Alias = "people/profile"}}}))
        Dim result As New UserMessageFormatter()
        ' The formatter's private _userDictionary is filled by Id, so it can find Jane and Bob
        ' from this table.
        Dim known As Dictionary(Of Long, UserData) = CType(GetType(UserMessageFormatter).GetField("_userDictionary", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(result), Dictionary(Of Long, UserData))
        For Each user As UserData In users
            known(user.Id) = user
        Next
        Return result
    End Function

    Private Shared ReadOnly Jane As New UserData() With {.Id = 7, .Username = "jane", .DisplayName = "Jane Doe"}
    Private Shared ReadOnly Bob As New UserData() With {.Id = 9, .Username = "bob", .DisplayName = "Bob Roe"}

    <Fact>
    Public Sub BlockMessageNamesTheActingAndTheBlockedUserWithTheirProfileLinks()
        ' The type comes first, then the object id, then the acting user (Jane); the blocked user
        ' Bob is given through ScopeObjectId.
        Dim activity As New ActivityData(EnumUserActivityType.User_Blocked, 0, Jane.Id) With {.ScopeObjectId = Bob.Id}
        Dim text As String = Formatter(Jane, Bob).Format(activity, 1033, "@SubjectUser.DisplayName@ blocked @DirectObjectUser.DisplayName@ (@DirectObjectUser.TemplateAlias@)")
        ' The template alias is SitePath "/site/" joined to the proxied alias "people/profile".
        Assert.Equal("Jane Doe blocked Bob Roe (/site/people/profile)", text)
    End Sub

    <Fact>
    Public Sub TheAffectedUserComesFromTheScopeForBlocksAndFromTheObjectForProfileUpdates()
        ' A profile update names the user of ObjectId; a block the one of ScopeObjectId.
        Dim update As New ActivityData(EnumUserActivityType.User_Drived_Profile_Update, Bob.Id, Jane.Id) With {.ScopeObjectId = Jane.Id}
        Assert.Equal("Jane Doe updated Bob Roe", Formatter(Jane, Bob).Format(update, 1033, "@SubjectUser.DisplayName@ updated @DirectObjectUser.DisplayName@"))
        ' An unblock also takes the affected user from the scope: ObjectId is Jane but the scope
        ' is Bob, so Bob is named.
        Dim unblock As New ActivityData(EnumUserActivityType.User_Unblocked, Jane.Id, Jane.Id) With {.ScopeObjectId = Bob.Id}
        Assert.Equal("Bob Roe", Formatter(Jane, Bob).Format(unblock, 1033, "@DirectObjectUser.DisplayName@"))
        ' Any other activity fills the acting user only.
        Dim other As New ActivityData(EkEnumeration.ActivityType.UserActivityBlogPost, Bob.Id, Jane.Id)
        ' Only the acting user's token is filled ("jane"); the direct-object token stays in the
        ' text as written.
        Assert.Equal("jane @DirectObjectUser.UserName@", Formatter(Jane, Bob).Format(other, 1033, "@SubjectUser.UserName@ @DirectObjectUser.UserName@"))
    End Sub

    <Fact>
    Public Sub DirectorySignInThatTheDirectoryRefusesGivesNoUserWithoutAskingTheStore()
        SiteSettings(1, True)
        ' No directory answers on this machine: the bind fails, so the user store (whose database
        ' can't be reached either, and would throw) is never asked.
        Dim user As UserData = New EkUser(Request()).ValidateUser("jsmith", "secret", "localhost")
        ' A refused sign-in still returns a UserData, just an empty one: Id 0 and no user name.
        Assert.Equal(0, user.Id)
        Assert.True(String.IsNullOrEmpty(user.Username))
    End Sub

    <Fact>
    Public Sub DisplayNamesCarryTheDomainOnlyUnderDirectorySignIn()
        SiteSettings(1, False)
        Dim users As New EkUser(Request())
        ' ADAuthentication is 1 and ADIntegration is off, so a user name gets "@" plus the domain.
        Assert.Equal("jsmith@corp.example.com", users.FormatDisplayName("jsmith", "corp.example.com", EkUser.eUserType.user))
        ' Under AD sign-in without AD groups, group names stay bare; renamed duplicates too.
        Assert.Equal("Editors", users.FormatDisplayName("Editors", "corp.example.com", EkUser.eUserType.Group))
        ' A name already holding "_@_" gets no second domain, and an empty domain adds nothing.
        Assert.Equal("jsmith_@_corp", users.FormatDisplayName("jsmith_@_corp", "corp.example.com", EkUser.eUserType.user))
        Assert.Equal("jsmith", users.FormatDisplayName("jsmith", "", EkUser.eUserType.user))
        ' With ADAuthentication 0, no domain is added even when the domain and AD integration are
        ' set.
        SiteSettings(0, True)
        Assert.Equal("jsmith", users.FormatDisplayName("jsmith", "corp.example.com", EkUser.eUserType.user))
    End Sub

    <Fact>
    Public Sub SignOutOfARequestWithoutTheSignInCookieExpiresNothing()
        SiteSettings(0, False)
        Dim users As New EkUser(Request())
        ' The request carries no cookies and the response writes to TextWriter.Null.
        ' HttpContext.Current is reset in Finally so later tests don't inherit it.
        System.Web.HttpContext.Current = New System.Web.HttpContext(New System.Web.HttpRequest("", "http://127.0.0.1/logout.aspx", ""), New System.Web.HttpResponse(System.IO.TextWriter.Null))
        Try
            users.DeleteCookie()
            ' No expiring cookie is added to the response for a sign-in cookie that was never
            ' sent.
            Assert.Equal(0, System.Web.HttpContext.Current.Response.Cookies.Count)
        Finally
            System.Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
