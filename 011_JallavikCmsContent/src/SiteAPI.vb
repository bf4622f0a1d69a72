' Plain data structures and two interfaces for a blog-publishing endpoint. The structures carry
' posts, their enclosures and sources, categories, blog descriptions, uploaded files and a
' returned URL. Both interfaces take a username and password on every call, and the post, category
' and media methods exchange the structures defined here. Everything is public fields with no
' behaviour of its own.
Imports Jallavik.Cms
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Catalog
Imports Jallavik.Cms.Framework.Organization
Imports System.Web
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.Common.EkEnumeration
Imports System.IO
Imports System.Web.UI
Imports Newtonsoft.Json
Imports System.Net.Mail

''' <summary>
''' Attachment on a post, described by its length, type string and URL.
''' </summary>
Public Structure Enclosure
    Public length As Int32
    Public type As String
    Public url As String
End Structure
Public Structure Post
    Public dateCreated As DateTime
    Public description As String
    Public title As String
    Public categories() As String
    Public enclosure As Enclosure
    Public link As String
    Public permalink As String
    ''' <summary>
    ''' Typed Object, so implementations must convert it before treating it as text or a number.
    ''' </summary>
    Public postid As Object
    Public source As Source
    Public userid As String
    ' Wordpress app will report an error if we don't set these
    Public mt_allow_comments As Object
    Public mt_allow_pings As Object
    Public mt_convert_breaks As Object
    Public mt_text_more As String
    Public mt_excerpt As String

End Structure
Public Structure Source
    Public name As String
    Public url As String
End Structure
Public Structure Category
    Public categoryId As String
    Public categoryName As String
End Structure
Public Structure CategoryInfo
    Public description As String
    Public htmlUrl As String
    Public rssUrl As String
    Public title As String
    Public categoryid As String
End Structure
Public Structure BlogInfo
    Public blogid As String
    Public url As String
    Public blogName As String
End Structure
Public Structure FileData
    ''' <summary>
    ''' Raw uploaded content. imgpath and filepath are extra fields beyond name and type.
    ''' </summary>
    Public bits As Byte()
    Public name As String
    Public type As String
    '  added to support ios image upload with spliting file into mulitiple bits
    Public imgpath As String
    Public filepath As String
End Structure
Public Structure UrlData
    Public url As String
End Structure
''' <summary>
''' Blog listing and deletion. deletePost takes a publish flag alongside the post id.
''' </summary>
Public Interface IBlogger
    Function getUsersBlogs(ByVal appKey As String, ByVal username As String, ByVal password As String) As BlogInfo()
    Function deletePost(ByVal appKey As String, ByVal postid As String, ByVal username As String, ByVal password As String, ByVal publish As Boolean) As Boolean
End Interface
Public Interface IMetaWeblog
    ''' <summary>
    ''' Returns Object, unlike newPost, which returns a String.
    ''' </summary>
    Function editPost(ByVal postid As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As Object
    Function getCategories(ByVal blogid As String, ByVal username As String, ByVal password As String) As CategoryInfo()
    Function getPost(ByVal postid As String, ByVal username As String, ByVal password As String) As Post
    ''' <summary>
    ''' numberOfPosts is passed through as given; this interface sets no limit on it.
    ''' </summary>
    Function getRecentPosts(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal numberOfPosts As Integer) As Post()
    Function newPost(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal post As Post, ByVal publish As Boolean) As String
    Function newMediaObject(ByVal blogid As String, ByVal username As String, ByVal password As String, ByVal file As FileData) As UrlData
End Interface
