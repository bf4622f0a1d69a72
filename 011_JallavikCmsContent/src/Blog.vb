Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Jallavik.Cms.DataIO

''' <summary>
''' A blog (a blog folder and its posts) as the ContentAPI works on it: added, its properties saved,
''' posts added; and the Blogger and MetaWeblog calls of blog editors (ContentAPI.MetaWeblogAPI),
''' each also in a response_ form that answers as an XML-RPC methodResponse, or a fault when the
''' call fails. Every editor call signs in with its own user name and password.
''' </summary>
Public Class Blog
    Inherits BlogData
    Implements IBlogger, IMetaWeblog

    ''' <summary>
    ''' The same request object is used for every call. SignIn changes its UserId and CallerId, and
    ''' every later call on this Blog then acts as that user.
    ''' </summary>
    Private ReadOnly m_RequestInfo As EkRequestInformation

    Public Sub New(ByVal requestInfo As EkRequestInformation)
        m_RequestInfo = requestInfo
    End Sub

    ''' <summary>
    ''' A new EkContent is built on each call. It is built from m_RequestInfo as it stands, so one
    ''' built after SignIn carries the signed-in user.
    ''' </summary>
    Private Function EkContentRef() As EkContent
        Return New EkContent(m_RequestInfo)
    End Function

#Region "Blog"
    ''' <summary>Adds the blog folder under ParentId with these properties; Id (and so BlogID) becomes the new folder's.</summary>
    Public Sub Add()
        ' Entries are {value, key}. The comment flags are sent as "1" or an empty string, not as
        ' booleans. Visibility goes as its number in text form. Categories are joined by ";", so
        ' {"News","Tech"} becomes "News;Tech" and Nothing becomes "".
        Dim folder As New Collection From {{ParentId, "ParentID"}, {Name, "FolderName"}, {If(Description, ""), "FolderDescription"}, {If(StyleSheet, ""), "StyleSheet"},
            {XmlInherited, "XmlInherited"}, {False, "PublishPdfActive"}, {True, "IsBlog"}, {If(Title, ""), "BlogTitle"}, {CInt(Visibility).ToString(), "BlogVisible"},
            {If(EnableComments, "1", ""), "CommentEnable"}, {If(ModerateComments, "1", ""), "CommentModerate"}, {If(RequiresAuthentication, "1", ""), "CommentRequire"},
            {String.Join(";", If(Categories, New String() {})), "blogcategories"}, {If(BlogRoll Is Nothing, Nothing, BlogRoll.Items), "blogroll"}}
        ' TemplateFileName is added only when it is set; when it is empty the key is left out.
        If Not String.IsNullOrEmpty(TemplateFileName) Then folder.Add(TemplateFileName, "TemplateFileName")
        ' The folder is created from this collection, and the code then reads FolderID back out of
        ' the same collection.
        EkContentRef().AddContentFolderv2_0(folder)
        ' If FolderID is absent after the call, the Collection indexer throws and Id keeps its old
        ' value.
        Id = CLng(folder("FolderID"))
    End Sub

    ''' <summary>Saves the blog folder's (Id) properties and its blog settings.</summary>
    Public Sub UpdateBlogProperties()
        ' Unlike Add, this sends the comment settings as booleans and Visibility as a number. It
        ' always sends InheritMetadata 1 and SitemapPathInherit True, and it adds NotifyURL and
        ' PostsVisible.
        EkContentRef().UpdateBoardPropertiesv2_0(New Collection From {{Id, "FolderID"}, {Name, "FolderName"}, {If(Description, ""), "FolderDescription"}, {If(StyleSheet, ""), "StyleSheet"},
            {If(TemplateFileName, ""), "TemplateFileName"}, {XmlInherited, "XmlInherited"}, {1, "InheritMetadata"}, {True, "SitemapPathInherit"}, {True, "isblog"},
            {CInt(Visibility), "blog_visibility"}, {If(Title, ""), "blogtitle"}, {PostsVisible, "postsvisible"}, {EnableComments, "enablecomments"}, {ModerateComments, "moderatecomments"},
            {RequiresAuthentication, "requireauthentication"}, {If(NotifyURL, ""), "notifyurl"}, {String.Join(";", If(Categories, New String() {})), "blogcategories"},
            {If(BlogRoll Is Nothing, Nothing, BlogRoll.Items), "blogroll"}})
    End Sub

    ''' <summary>Adds the post to the blog (Id), checked in, with its categories, tags, trackback and ping setting; gives its id.</summary>
    Public Function AddPost(ByVal post As ContentData, ByVal categories() As String, ByVal pingback As Boolean, ByVal tags As String, ByVal trackbackUrl As String) As Long
        ' The ContentData is broken into its fields, and the post is always added with the Checkin
        ' action.
        Return AddPost(post.Title, post.Html, post.Teaser, post.Comment, post.LanguageId, categories, pingback, tags, trackbackUrl, EkEnumeration.ContentAddAction.Checkin)
    End Function

    Private Function AddPost(ByVal title As String, ByVal html As String, ByVal summary As String, ByVal comment As String, ByVal languageId As Integer, ByVal categories() As String,
                             ByVal pingback As Boolean, ByVal tags As String, ByVal trackbackUrl As String, ByVal action As EkEnumeration.ContentAddAction) As Long
        ' Each setting becomes a meta element whose id attribute is the number of its content
        ' property. Categories are joined by ";", and pingback is written as "yes" or "no".
        Dim meta As New XElement("metadata",
            New XElement("meta", New XAttribute("id", CInt(EkEnumeration.CMSContentProperty.Tags)), If(tags, "")),
            New XElement("meta", New XAttribute("id", CInt(EkEnumeration.CMSContentProperty.Categories)), String.Join(";", If(categories, New String() {}))),
            New XElement("meta", New XAttribute("id", CInt(EkEnumeration.CMSContentProperty.Trackback)), If(trackbackUrl, "")),
            New XElement("meta", New XAttribute("id", CInt(EkEnumeration.CMSContentProperty.Pingback)), If(pingback, "yes", "no")))
        ' The post goes into folder Id, so Id must already be the blog's. A languageId of 0 or
        ' less falls back to the request's content language, and Nothing text fields are sent as
        ' "".
        Return EkContentRef().AddContent("", "", "", "", title, If(comment, ""), If(html, ""), "", If(summary, ""), CStr(If(languageId > 0, languageId, m_RequestInfo.ContentLanguage)),
            Id, "", "", meta.ToString(SaveOptions.DisableFormatting), 0, -1, 0, EkEnumeration.CMSContentType.Content, EkEnumeration.CMSContentSubtype.Content, "", action)
    End Function

    ''' <summary>The blog's settings and newest posts (up to count).</summary>
    Private Function Read(ByVal blogId As Long, ByVal count As Integer) As BlogData
        ' The start-date range is All, so count alone limits how many posts come back.
        Return EkContentRef().GetBlog(blogId, "", count, m_RequestInfo.ContentLanguage, EkEnumeration.BlogStartDateRange.All)
    End Function
#End Region

#Region "Blogger and MetaWeblog"
    ''' <summary>Signs the editor in: the request acts as that user from now on; a wrong name or password throws.</summary>
    Private Sub SignIn(ByVal username As String, ByVal password As String)
        ' ValidateUser decides whether the name and password are correct; the code checks only
        ' what it returns.
        Dim user As UserData = New EkUserRW(m_RequestInfo).ValidateUser(username, password, "")
        ' A returned user with Id 0 is refused in the same way as Nothing.
        If user Is Nothing OrElse user.Id = 0 Then Throw New UnauthorizedAccessException("Invalid user name or password.")
        ' Both ids are set, so later data calls and Demand-style checks act as the editor.
        m_RequestInfo.UserId = user.Id
        m_RequestInfo.CallerId = user.Id
    End Sub

    ''' <summary>The editor's own blog, when the user has one.</summary>
    Public Function getUsersBlogs(ByVal appKey As String, ByVal username As String, ByVal password As String) As BlogInfo() Implements IBlogger.getUsersBlogs
        SignIn(username, password)
        ' The lookup uses the UserId that SignIn has just set.
        Dim blogId As Long = New EkContentRW(m_RequestInfo).GetUserBlog(m_RequestInfo.UserId)
        ' A blog id of 0 or less means the user has none, and an empty array is returned rather
        ' than a fault.
        If blogId <= 0 Then Return New BlogInfo() {}
        Dim blog As BlogData = Read(blogId, 0)
        ' The blog's Title is shown when it is set, otherwise its folder Name. The url is always
        ' the site path.
        Return New BlogInfo() {New BlogInfo With {.blogid = blogId.ToString(), .blogName = If(String.IsNullOrEmpty(blog.Title), blog.Name, blog.Title), .url = m_RequestInfo.SitePath}}
    End Function

    Public Function deletePost(ByVal appKey As String, ByVal postid As String, ByVal username As String, ByVal password As String, ByVal publish As Boolean) As Boolean Implements IBlogger.deletePost
        SignIn(username, password)
        ' CLng throws on a non-numeric postid; in the response_ form that becomes a fault.
        EkContentRef().DeleteContent(CLng(postid))
        Return True
    End Function

    ''' <summary>Saves the post's title and text; publish publishes it, else it is checked in.</summary>
    Public Function editPost(ByVal postid As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As Object Implements IMetaWeblog.editPost
        SignIn(username, password)
        Dim ek As EkContent = EkContentRef()
        ' The staged version is read so that fields the editor leaves out keep their current
        ' values.
        Dim stored As ContentData = ek.GetContentById(CLng(postid), ContentResultType.Staged)
        ' If() falls back to the stored value, so a Nothing title, description or excerpt leaves
        ' that field as it was. Language, comment, type and asset always come from the stored
        ' item.
        ek.SaveContentv2_0(New ContentEditData With {.Id = stored.Id, .LanguageId = stored.LanguageId, .Title = If(post.title, stored.Title), .Html = If(post.description, stored.Html),
            .Teaser = If(post.mt_excerpt, stored.Teaser), .Comment = stored.Comment, .ContType = stored.Type, .AssetData = stored.AssetData})
        ' The save is followed by either a publish or a check-in, so the item is never left
        ' checked out.
        If publish Then ek.PublishContentv2_0(stored.Id) Else ek.CheckIn(stored.Id)
        Return True
    End Function

    Public Function getCategories(ByVal blogid As String, ByVal username As String, ByVal password As String) As CategoryInfo() Implements IMetaWeblog.getCategories
        SignIn(username, password)
        ' Empty category strings are dropped. Each remaining category serves as its own id, title
        ' and description, and the URLs stay empty.
        Return If(Read(CLng(blogid), 0).Categories, New String() {}).Where(Function(c) c.Length > 0).Select(Function(c) New CategoryInfo With {.categoryid = c, .title = c, .description = c, .htmlUrl = "", .rssUrl = ""}).ToArray()
    End Function

    Public Function getPost(ByVal postid As String, ByVal username As String, ByVal password As String) As Post Implements IMetaWeblog.getPost
        SignIn(username, password)
        ' GetBlogPostDataOnly is called with the stored item's own id and language.
        Dim stored As ContentData = EkContentRef().GetContentById(CLng(postid), ContentResultType.Staged)
        ' Categories stay Nothing when the item has no blog post data.
        Dim meta As BlogPostData = EkContentRef().GetBlogPostDataOnly(stored.Id, stored.LanguageId)
        Return New Post With {.postid = stored.Id.ToString(), .title = stored.Title, .description = stored.Html, .dateCreated = stored.DateCreated, .link = stored.Quicklink,
            .permalink = stored.Quicklink, .userid = stored.UserId.ToString(), .categories = If(meta Is Nothing, Nothing, meta.Categories), .mt_excerpt = stored.Teaser}
    End Function

    ''' <summary>The blog's newest posts, up to numberOfPosts.</summary>
    Public Function getRecentPosts(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal numberOfPosts As Integer) As Post() Implements IMetaWeblog.getRecentPosts
        SignIn(username, password)
        ' Take trims the result to numberOfPosts even if Read returns more. A count of 0 or less
        ' gives an empty array.
        Return If(Read(CLng(blogid), numberOfPosts).Content, New BlogPostData() {}).Take(numberOfPosts).Select(Function(p) New Post With {.postid = p.Id.ToString(), .title = p.Title,
            .description = p.Html, .dateCreated = p.DateCreated, .link = p.QuickLink, .permalink = p.QuickLink, .userid = p.UserId.ToString(), .categories = p.Categories, .mt_excerpt = p.Teaser}).ToArray()
    End Function

    ''' <summary>Adds the post to the blog; publish publishes it, else it is checked in. Gives the new post's id.</summary>
    Public Function newPost(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As String Implements IMetaWeblog.newPost
        SignIn(username, password)
        ' This changes the instance's Id, so AddPost and any later call on this Blog work on this
        ' blog.
        Id = CLng(blogid)
        ' Editor posts carry no comment, tags or trackback, use language 0 and have pingback off.
        ' The action is Publish or Checkin according to publish.
        Return AddPost(post.title, post.description, post.mt_excerpt, "", 0, post.categories, False, "", "", If(publish, EkEnumeration.ContentAddAction.Publish, EkEnumeration.ContentAddAction.Checkin)).ToString()
    End Function

    ''' <summary>Saves the file in the site's uploaded images folder (under the blog's id) and gives its address.</summary>
    Public Function newMediaObject(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal file As FileData) As UrlData Implements IMetaWeblog.newMediaObject
        SignIn(username, password)
        ' Backslashes become slashes, and only the last path segment is kept. A name of
        ' "a\b/c.png" ends up as "c.png".
        Dim name As String = Path.GetFileName(If(file.name, "").Replace("\"c, "/"c).Split("/"c).Last())
        ' A name that ends with a slash, or no name at all, leaves nothing and is refused.
        If name.Length = 0 Then Throw New ArgumentException("The file has no name.")
        ' Files are kept under uploadedimages/<blog id>. CLng turns the id to digits, so "0042"
        ' becomes the folder "42".
        Dim folder As String = Path.Combine(m_RequestInfo.PhysicalSitePath, "uploadedimages", CLng(blogid).ToString())
        Directory.CreateDirectory(folder)
        ' A file with the same name is overwritten. A Nothing byte array writes an empty file.
        System.IO.File.WriteAllBytes(Path.Combine(folder, name), If(file.bits, New Byte() {}))
        ' The URL is built by joining text onto SitePath, so SitePath is expected to end with "/".
        Return New UrlData With {.url = m_RequestInfo.SitePath & "uploadedimages/" & CLng(blogid).ToString() & "/" & name}
    End Function

    Public Function response_getUsersBlogs(ByVal appKey As String, ByVal username As String, ByVal password As String) As XmlDocument
        ' Each response_ method wraps its call in a lambda. The call, and in the methods below the
        ' CStr of the id, then runs inside Respond, so a failure there becomes a fault rather than
        ' an exception.
        Return Respond(Function() getUsersBlogs(appKey, username, password))
    End Function

    Public Function response_deletePost(ByVal appKey As String, ByVal postid As Object, ByVal username As String, ByVal password As String, ByVal publish As Boolean) As XmlDocument
        ' postid arrives as Object because XML-RPC may send it as an int or a string; CStr accepts
        ' either.
        Return Respond(Function() deletePost(appKey, CStr(postid), username, password, publish))
    End Function

    Public Function response_editPost(ByVal postid As Object, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As XmlDocument
        Return Respond(Function() editPost(CStr(postid), username, password, post, publish))
    End Function

    Public Function response_getCategories(ByVal blogid As Object, ByVal username As String, ByVal password As String) As XmlDocument
        Return Respond(Function() getCategories(CStr(blogid), username, password))
    End Function

    Public Function response_getPost(ByVal postid As Object, ByVal username As String, ByVal password As String) As XmlDocument
        Return Respond(Function() getPost(CStr(postid), username, password))
    End Function

    Public Function response_getRecentPosts(ByVal blogid As Object, ByVal username As String, ByVal password As String, ByVal numberOfPosts As Integer) As XmlDocument
        Return Respond(Function() getRecentPosts(CStr(blogid), username, password, numberOfPosts))
    End Function

    Public Function response_newMediaObject(ByVal blogid As Object, ByVal username As String, ByVal password As String, ByVal file As FileData) As XmlDocument
        Return Respond(Function() newMediaObject(CStr(blogid), username, password, file))
    End Function

    Public Function response_newPost(ByVal blogid As Object, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As XmlDocument
        Return Respond(Function() newPost(CStr(blogid), username, password, post, publish))
    End Function
#End Region

#Region "XML-RPC"
    ''' <summary>The call's result as an XML-RPC methodResponse; a fault (code 4, the error's message) when it throws.</summary>
    Public Shared Function Respond(ByVal [call] As Func(Of Object)) As XmlDocument
        Dim doc As New XmlDocument
        ' CType is needed because AppendChild returns XmlNode and the element is used as the
        ' document root.
        Dim response As XmlElement = CType(doc.AppendChild(doc.CreateElement("methodResponse")), XmlElement)
        Try
            ' The call runs first; its result is serialized only after it returns.
            Dim result As Object = [call]()
            ' params, param and value are nested in one chain.
            response.AppendChild(doc.CreateElement("params")).AppendChild(doc.CreateElement("param")).AppendChild(RpcValue(doc, result))
        Catch ex As Exception
            ' When the exception wraps another one, the inner message is reported. The Dictionary
            ' is serialized as a struct, and the code 4 as an int.
            Dim fault As New Dictionary(Of String, Object) From {{"faultCode", 4}, {"faultString", If(ex.InnerException, ex).Message}}
            ' RemoveAll clears anything the success path had already added before serialization
            ' threw, so the response holds only the fault.
            response.RemoveAll()
            response.AppendChild(doc.CreateElement("fault")).AppendChild(RpcValue(doc, fault))
        End Try
        Return doc
    End Function

    ''' <summary>A value element: strings, numbers (ids too big for int as strings), booleans, dates, bytes as base64, arrays, and structures or dictionaries as structs.</summary>
    Private Shared Function RpcValue(ByVal doc As XmlDocument, ByVal value As Object) As XmlElement
        Dim element As XmlElement = doc.CreateElement("value")
        ' Writes one typed child, such as <string> or <int>, with the given text into this value
        ' element.
        Dim typed = Sub(name As String, text As String) element.AppendChild(doc.CreateElement(name)).InnerText = text
        If value Is Nothing OrElse TypeOf value Is String Then
            ' Nothing is written as an empty string.
            typed("string", If(CStr(value), ""))
        ElseIf TypeOf value Is Boolean Then
            ' Booleans are written as "1" or "0".
            typed("boolean", If(CBool(value), "1", "0"))
        ElseIf TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then
            ' Numbers are written in invariant culture, so no thousands separators appear.
            typed("int", Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        ElseIf TypeOf value Is Long Then
            ' Longs are written as strings because XML-RPC int is 32-bit. A post id of 5000000000
            ' is sent as <string>5000000000</string>.
            typed("string", Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        ElseIf TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal Then
            ' Decimal is written as a double, in invariant culture, so the decimal mark is always
            ' ".".
            typed("double", Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        ElseIf TypeOf value Is Date Then
            ' No time zone is written; the Date's own clock time is sent as is.
            typed("dateTime.iso8601", CDate(value).ToString("yyyyMMdd'T'HH':'mm':'ss", Globalization.CultureInfo.InvariantCulture))
        ElseIf TypeOf value Is Byte() Then
            ' This check must come before the Array branch, or a byte array would be written as a
            ' list of ints.
            typed("base64", Convert.ToBase64String(CType(value, Byte())))
        ElseIf TypeOf value Is IDictionary Then
            ' Dictionary keys go through CStr, so a key that cannot convert throws and the
            ' caller's Respond turns that into a fault.
            Dim struct As XmlNode = element.AppendChild(doc.CreateElement("struct"))
            For Each entry As DictionaryEntry In CType(value, IDictionary)
                AddMember(doc, struct, CStr(entry.Key), entry.Value)
            Next
        ElseIf TypeOf value Is Array Then
            ' Each element is serialized recursively, so nested arrays and structs work.
            Dim data As XmlNode = element.AppendChild(doc.CreateElement("array")).AppendChild(doc.CreateElement("data"))
            For Each item As Object In CType(value, Array)
                data.AppendChild(RpcValue(doc, item))
            Next
        Else
            ' Other objects, such as Post and BlogInfo, become structs of their public instance
            ' fields only; properties are not written.
            Dim struct As XmlNode = element.AppendChild(doc.CreateElement("struct"))
            For Each field As FieldInfo In value.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
                AddMember(doc, struct, field.Name, field.GetValue(value))
            Next
        End If
        Return element
    End Function

    Private Shared Sub AddMember(ByVal doc As XmlDocument, ByVal struct As XmlNode, ByVal name As String, ByVal value As Object)
        ' Each member holds its name followed by the recursively built value.
        Dim member As XmlNode = struct.AppendChild(doc.CreateElement("member"))
        member.AppendChild(doc.CreateElement("name")).InnerText = name
        member.AppendChild(RpcValue(doc, value))
    End Sub
#End Region

End Class
