' Extends WebClient so that each HTTP request it builds carries an "ecm" cookie naming the site's
' built-in user. When GetWebRequest produces an HttpWebRequest, GetAuthCookie draws a fresh random
' identifier, records it through EkContentRW, and builds the cookie from the request information
' given to the constructor. Cookies accumulate in one container per instance. The built-in user
' name is looked up once and cached in a shared field used by all instances.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports System.Net
Imports System.Security.Cryptography
Friend Class CookieAwareWebClient
    Inherits WebClient
    Private m_container As New CookieContainer()
    Private m_reqInfo As New EkRequestInformation
    Public Shared builtinUserName As String = ""
    Public Sub New(ByVal requestInfo As EkRequestInformation)
        MyBase.New()
        m_reqInfo = requestInfo
    End Sub

    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
        Dim request As WebRequest = MyBase.GetWebRequest(address)

        'modify request if its HttpRequest
        If TypeOf request Is HttpWebRequest Then
            ' Each HTTP request adds another cookie to the same container; non-HTTP requests pass
            ' through unchanged.
            Me.m_container.Add(GetAuthCookie())
            CType(request, HttpWebRequest).CookieContainer = Me.m_container
        End If

        Return request
    End Function
    Private Function GetAuthCookie() As Cookie
        Dim randomBytes(3) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(randomBytes)
        End Using
        ' Masking with Integer.MaxValue clears the sign bit so the identifier is never negative,
        ' e.g. bytes read as -5 (0xFFFFFFFB) become 2147483643.
        Dim uniqueidentificiation As Integer = BitConverter.ToInt32(randomBytes, 0) And Integer.MaxValue
        Dim contentRW As New EkContentRW(m_reqInfo)
        ' The identifier is registered through EkContentRW before it is written into the cookie's
        ' site_id and unique_id values.
        contentRW.SetBuiltinUserUniqueIdentification(uniqueidentificiation)
        ' The field is shared, so the first lookup serves every later instance.
        If (builtinUserName = "") Then
            builtinUserName = contentRW.GetBuiltinUserName()
        End If

        ' Joins SitePath and the identifier with a hyphen, e.g. SitePath "/" and identifier 42
        ' give "/-42".
        Dim siteid As String = m_reqInfo.SitePath & "-" & uniqueidentificiation.ToString()
        Dim authcookie As New Cookie()
        authcookie.Name = "ecm"
        authcookie.Domain = m_reqInfo.HostUrl
        authcookie.Value = "user_id=999999999&site_id=" & siteid & "&userfullname=" & builtinUserName & "&displayname=&username=" & builtinUserName & "&new_site=" & m_reqInfo.SitePath & "&unique_id=" & uniqueidentificiation & "&editoroptions=contentdesigner&site_preview=0&langvalue=&isMembershipUser=0&last_login_date=" & DateTime.UtcNow & "&dm=" & m_reqInfo.HostUrl & "&DefaultLanguage=" & m_reqInfo.ContentLanguage & "&NavLanguage=" & m_reqInfo.ContentLanguage & "&SiteLanguage=" & m_reqInfo.ContentLanguage & "&DefaultCurrency=840&SiteCurrency=840&template=&folderid=&width=900&height=580&pagesize=50&FolderPath=&DisplayBorders=1&DisplayTitleText=1&UserCulture=1033&LastValidLanguageID=" & m_reqInfo.ContentLanguage & "&ekTimeZone=Eastern Standard Time"

        Return authcookie
    End Function
End Class
