Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Framework.Core
Imports System.Xml
Imports System.Text
Imports Jallavik.Cms.Controls
Imports Jallavik.Cms.xml
Imports System.Collections.ObjectModel

Partial Public Class ContentAPI
    Inherits CommonApi
#Region "Mobile"

    ''' <summary>
    ''' Function will receive XML and produce XML as defined. This Function will treat
    ''' the input XML as a MetaWeblogAPI call, execute the call over pre-existing Jallavik internal
    ''' framework functions, and return as output an XML representation of the response.
    ''' 
    ''' If a method called can not be honored, then it should return some approximation 
    ''' of an error message due to the conditions/requirements.
    ''' </summary>
    Public Function MetaWeblogAPI(ByVal xRequest As XmlDocument) As XmlDocument
        ' xResponse starts as an empty document and is returned unchanged when the lowered method
        ' name matches no case below, so an unsupported call yields an empty XmlDocument rather
        ' than an exception.
        Dim xResponse As New XmlDocument
        ' Created before the dispatch, so oBlog is never Nothing when a response_* method is
        ' called, whether or not the credential check in the chosen case succeeds. Each response_*
        ' call also receives the username and password.
        Dim oBlog As New Content.Blog(Me.RequestInformationRef)

        ' Failures while reading parameters land in the Catch below and go to
        ' EkException.ThrowException. These include a missing param node (Item returns Nothing),
        ' non-numeric ids and invalid base64.
        Try
            'Determine what MetaBlogAPI was called
            Dim MethodNode As XmlNode = xRequest.SelectSingleNode("methodCall/methodName")

            'First, handle "." syntax
            Dim methodArray As Array = Split(MethodNode.InnerText, ".")

            If (methodArray.Length > 1) Then
                'Only concern ourselves with anything in the MetaWebLog.* method set, or just the * methods if no "." is given
                Dim MethodSet As String = methodArray(0)
                Dim MethodName As String = methodArray(1)
            Else
                Dim MethodName As String = MethodNode.InnerText
            End If

            ' Dispatch uses the whole lowered name. "metaWeblog.newPost" and a bare "newpost"
            ' reach the same case, but a name with any other prefix matches nothing.
            Dim strMethodName As String = MethodNode.InnerText.ToLower

            'Now call correct MetaWeblogAPI
            Select Case strMethodName
                ' blogger.getUsersBlogs parameters are read by position: appkey, username,
                ' password.
                Case "blogger.getusersblogs", "getusersblogs"
                    Dim appkey As String = ""
                    Dim username As String = ""
                    Dim pword As String = ""

                    ' Parameters are positional under methodCall/params/param. FirstChild of each
                    ' param is its value element, and InnerText flattens a typed wrapper, so
                    ' <value><string>bob</string></value> gives "bob".
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")
                    appkey = mws.Item(0).FirstChild.InnerText()
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()

                    ' The check only decides whether oBlog is rebuilt; the response call below
                    ' runs in either case.
                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    xResponse = oBlog.response_getUsersBlogs(appkey, username, pword)

                ' blogger.deletePost parameters by position: appkey, postid, username, password,
                ' publish.
                Case "blogger.deletepost", "deletepost"
                    Dim appKey As String = ""
                    Dim postid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim publish As Boolean = False
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")
                    appKey = mws.Item(0).FirstChild.InnerText()
                    ' Convert.ToInt64 throws FormatException for text such as "abc" or an empty
                    ' value, which reaches the Catch.
                    postid = Convert.ToInt64(mws.Item(1).FirstChild.InnerText())
                    username = mws.Item(2).FirstChild.InnerText()
                    pword = mws.Item(3).FirstChild.InnerText()
                    ' publish arrives as an XML-RPC boolean. ToInt32 then ToBoolean maps "1" to
                    ' True and "0" to False, while the text "true" throws FormatException.
                    publish = Convert.ToBoolean(Convert.ToInt32(mws.Item(4).FirstChild.InnerText()))

                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    xResponse = oBlog.response_deletePost(appKey, postid, username, pword, publish)


                ' metaWeblog.editPost parameters by position: postid, username, password, the post
                ' struct (param 3), and publish (param 4).
                Case "metaweblog.editpost", "editpost"
                    Dim postid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim publish As Boolean = False
                    Dim p As New Content.Post
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")

                    'we need to account for SharePoint publishing's non standard weblog receipt of postid
                    If (mws.Item(0).FirstChild.HasChildNodes) Then
                        ' Any non-empty value element has a child, either a text node or a typed
                        ' element such as <string> or <i4>. Both <value>42</value> and
                        ' <value><i4>42</i4></value> therefore yield 42 here. Only an empty
                        ' <value/> reaches the Else, where ToInt64 of empty text throws.
                        postid = Convert.ToInt64(mws.Item(0).FirstChild.FirstChild.InnerText())
                    Else
                        postid = Convert.ToInt64(mws.Item(0).FirstChild.InnerText())
                    End If
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()
                    ' Index 4 skips param 3, the struct, which is read member by member below.
                    publish = Convert.ToBoolean(Convert.ToInt32(mws.Item(4).FirstChild.InnerText()))
                    ' This XPath collects members of every struct under any param. Each member
                    ' with a handled name is applied in document order, so a later duplicate name
                    ' overwrites an earlier one.
                    mws = xRequest.SelectNodes("methodCall/params/param/value/struct/member")

                    ' For each member, the name and value children are located by element name,
                    ' ignoring case and ignoring any other child nodes.
                    For i As Integer = 0 To mws.Count - 1

                        Dim memberName As String = ""
                        Dim valueN As XmlNode = Nothing

                        ' If a member has no value element, valueN stays Nothing. A handled name
                        ' then throws NullReferenceException into the outer Catch.
                        For j As Integer = 0 To mws(i).ChildNodes.Count - 1

                            If (mws(i).ChildNodes(j).Name.ToLower = "name") Then
                                memberName = mws(i).ChildNodes(j).InnerText
                            ElseIf (mws(i).ChildNodes(j).Name.ToLower = "value") Then
                                valueN = mws(i).ChildNodes(j)
                            End If

                        Next

                        ' Names compare case-insensitively. Members not listed, such as
                        ' dateCreated, are skipped, leaving the Post field at its default.
                        Select Case memberName.ToLower
                            Case "title"
                                ' ChildNodes(0) is the text node or the typed element; its
                                ' InnerText is the plain text either way. The Else runs only for
                                ' an empty value and gives "".
                                If (valueN.HasChildNodes) Then
                                    p.title = valueN.ChildNodes(0).InnerText
                                Else
                                    p.title = valueN.InnerText
                                End If

                            Case "link"
                                If (valueN.HasChildNodes) Then
                                    p.link = valueN.ChildNodes(0).InnerText
                                Else
                                    p.link = valueN.InnerText
                                End If

                            Case "description"
                                ' InnerText unescapes entities, so escaped markup such as
                                ' &lt;p&gt; inside the value arrives in description as <p>.
                                If (valueN.HasChildNodes) Then
                                    p.description = valueN.ChildNodes(0).InnerText
                                Else
                                    p.description = valueN.InnerXml
                                End If

                            ' categories is an XML-RPC array: value/array/data/value. Each inner
                            ' value contributes one string.
                            Case "categories"
                                Dim out As New ArrayList()
                                Dim aOut() As String = CType(Array.CreateInstance(GetType(String), 0), String())

                                ' All three HasChildNodes tests must pass before indexing: value
                                ' has an array, the array has data, and data has at least one
                                ' entry. Otherwise the list stays empty.
                                If (valueN.HasChildNodes AndAlso valueN.ChildNodes(0).HasChildNodes AndAlso valueN.ChildNodes(0).ChildNodes(0).HasChildNodes) Then
                                    For j As Integer = 0 To valueN.ChildNodes(0).ChildNodes(0).ChildNodes.Count - 1
                                        If valueN.ChildNodes(0).ChildNodes(0).ChildNodes(j).HasChildNodes Then
                                            ' Example: data holding
                                            ' <value><string>News</string></value><value>Tech</value>
                                            ' adds "News" and then "Tech", since both forms expose
                                            ' their text through ChildNodes(0).
                                            out.Add(valueN.ChildNodes(0).ChildNodes(0).ChildNodes(j).ChildNodes(0).InnerText)
                                        Else
                                            out.Add(valueN.ChildNodes(0).ChildNodes(0).ChildNodes(j).InnerText)
                                        End If
                                    Next

                                End If

                                ' ToArray(GetType(String)) produces a typed String(). An empty
                                ' list gives a zero-length array, so p.categories is set to an
                                ' empty array rather than Nothing whenever a categories member is
                                ' present.
                                aOut = CType(out.ToArray(GetType(String)), String())
                                p.categories = aOut

                        End Select

                    Next


                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    ' editPost is the only case here that passes a post id together with the
                    ' parsed Post; the publish flag goes through as read.
                    xResponse = oBlog.response_editPost(postid, username, pword, p, publish)

                ' metaWeblog.getCategories parameters by position: blogid, username, password.
                Case "metaweblog.getcategories", "getcategories"
                    Dim blogid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")

                    'we need to account for SharePoint publishing's non standard weblog receipt of postid
                    If (mws.Item(0).FirstChild.HasChildNodes) Then
                        ' Same child-node handling as the post id in editPost: <value>7</value>
                        ' and <value><string>7</string></value> both give blogid 7.
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.FirstChild.InnerText())
                    Else
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.InnerText())
                    End If
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()

                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    xResponse = oBlog.response_getCategories(blogid, username, pword)

                ' metaWeblog.getPost parameters by position: postid, username, password.
                Case "metaweblog.getpost", "getpost"
                    Dim postid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")

                    'we need to account for SharePoint publishing's non standard weblog receipt of postid
                    If (mws.Item(0).FirstChild.HasChildNodes) Then
                        postid = Convert.ToInt64(mws.Item(0).FirstChild.FirstChild.InnerText())
                    Else
                        postid = Convert.ToInt64(mws.Item(0).FirstChild.InnerText())
                    End If
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()

                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    xResponse = oBlog.response_getPost(postid, username, pword)

                ' metaWeblog.getRecentPosts parameters by position: blogid, username, password,
                ' numberOfPosts.
                Case "metaweblog.getrecentposts", "getrecentposts"
                    Dim blogid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim numberofposts As Integer = 5
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")

                    'we need to account for SharePoint publishing's non standard weblog receipt of postid
                    If (mws.Item(0).FirstChild.HasChildNodes) Then
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.FirstChild.InnerText())
                    Else
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.InnerText())
                    End If
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()
                    ' The initial 5 is always replaced, because param 3 is read unconditionally.
                    ' If that param is absent, Item(3) is Nothing and the read throws into the
                    ' Catch.
                    numberofposts = Convert.ToInt32(mws.Item(3).FirstChild.InnerText())

                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    xResponse = oBlog.response_getRecentPosts(blogid, username, pword, numberofposts)


                ' metaWeblog.newMediaObject parameters by position: blogid, username, password,
                ' then a struct describing the file. Only the name, bits, type, imgpath and
                ' filepath members are used.
                Case "metaweblog.newmediaobject", "newmediaobject"
                    Dim blogid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim fData As New Content.FileData
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")

                    'we need to account for SharePoint publishing's non standard weblog receipt of postid
                    If (mws.Item(0).FirstChild.HasChildNodes) Then
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.FirstChild.InnerText())
                    Else
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.InnerText())
                    End If
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()
                    ' As in editPost, members from any struct in the request are scanned, and
                    ' later duplicates overwrite earlier ones in fData.
                    mws = xRequest.SelectNodes("methodCall/params/param/value/struct/member")
                    For i As Integer = 0 To mws.Count - 1

                        Dim memberName As String = ""
                        Dim valueN As XmlNode = Nothing

                        For j As Integer = 0 To mws(i).ChildNodes.Count - 1

                            If (mws(i).ChildNodes(j).Name.ToLower = "name") Then
                                memberName = mws(i).ChildNodes(j).InnerText
                            ElseIf (mws(i).ChildNodes(j).Name.ToLower = "value") Then
                                valueN = mws(i).ChildNodes(j)
                            End If

                        Next

                        Select Case memberName.ToLower
                            Case "name"
                                If (valueN.HasChildNodes) Then
                                    fData.name = valueN.ChildNodes(0).InnerText
                                Else
                                    fData.name = valueN.InnerText
                                End If

                            Case "bits"
                                Dim b64 As String = ""

                                If (valueN.HasChildNodes) Then
                                    b64 = valueN.ChildNodes(0).InnerText
                                Else
                                    b64 = valueN.InnerText
                                End If

                                ' bits carries the file content as base64, decoded to raw bytes
                                ' (every four characters give up to three bytes). Malformed base64
                                ' throws FormatException into the Catch.
                                fData.bits = Convert.FromBase64String(b64)

                            Case "type"
                                If (valueN.HasChildNodes) Then
                                    fData.type = valueN.ChildNodes(0).InnerText
                                Else
                                    fData.type = valueN.InnerText
                                End If

                            Case "imgpath"
                                If (valueN.HasChildNodes) Then
                                    fData.imgpath = valueN.ChildNodes(0).InnerText
                                Else
                                    fData.imgpath = valueN.InnerText
                                End If

                            Case "filepath"
                                If (valueN.HasChildNodes) Then
                                    fData.filepath = valueN.ChildNodes(0).InnerText
                                Else
                                    fData.filepath = valueN.InnerText
                                End If

                        End Select

                    Next

                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    xResponse = oBlog.response_newMediaObject(blogid, username, pword, fData)

                ' metaWeblog.newPost parameters by position: blogid, username, password, the post
                ' struct (param 3), publish (param 4). The struct members are parsed exactly as in
                ' editPost.
                Case "metaweblog.newpost", "newpost"
                    Dim blogid As Int64 = 0
                    Dim username As String = ""
                    Dim pword As String = ""
                    Dim publish As Boolean = False
                    Dim p As New Content.Post
                    Dim mws As XmlNodeList = xRequest.SelectNodes("methodCall/params/param")

                    'we need to account for SharePoint publishing's non standard weblog receipt of postid
                    If (mws.Item(0).FirstChild.HasChildNodes) Then
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.FirstChild.InnerText())
                    Else
                        blogid = Convert.ToInt64(mws.Item(0).FirstChild.InnerText())
                    End If
                    username = mws.Item(1).FirstChild.InnerText()
                    pword = mws.Item(2).FirstChild.InnerText()
                    ' Index 4 again skips the struct. The same "1"/"0" rule applies, so textual
                    ' "true" throws.
                    publish = Convert.ToBoolean(Convert.ToInt32(mws.Item(4).FirstChild.InnerText()))
                    mws = xRequest.SelectNodes("methodCall/params/param/value/struct/member")

                    For i As Integer = 0 To mws.Count - 1

                        Dim memberName As String = ""
                        Dim valueN As XmlNode = Nothing

                        For j As Integer = 0 To mws(i).ChildNodes.Count - 1

                            If (mws(i).ChildNodes(j).Name.ToLower = "name") Then
                                memberName = mws(i).ChildNodes(j).InnerText
                            ElseIf (mws(i).ChildNodes(j).Name.ToLower = "value") Then
                                valueN = mws(i).ChildNodes(j)
                            End If

                        Next

                        Select Case memberName.ToLower
                            Case "title"
                                If (valueN.HasChildNodes) Then
                                    p.title = valueN.ChildNodes(0).InnerText
                                Else
                                    p.title = valueN.InnerText
                                End If

                            Case "link"
                                If (valueN.HasChildNodes) Then
                                    p.link = valueN.ChildNodes(0).InnerText
                                Else
                                    p.link = valueN.InnerText
                                End If

                            Case "description"
                                If (valueN.HasChildNodes) Then
                                    p.description = valueN.ChildNodes(0).InnerText
                                Else
                                    p.description = valueN.InnerXml
                                End If

                            Case "categories"
                                Dim out As New ArrayList()
                                Dim aOut() As String = CType(Array.CreateInstance(GetType(String), 0), String())

                                ' Guards the array/data/value path before indexing. When it fails,
                                ' the post gets an empty category array.
                                If (valueN.HasChildNodes AndAlso valueN.ChildNodes(0).HasChildNodes AndAlso valueN.ChildNodes(0).ChildNodes(0).HasChildNodes) Then
                                    For j As Integer = 0 To valueN.ChildNodes(0).ChildNodes(0).ChildNodes.Count - 1
                                        If valueN.ChildNodes(0).ChildNodes(0).ChildNodes(j).HasChildNodes Then
                                            out.Add(valueN.ChildNodes(0).ChildNodes(0).ChildNodes(j).ChildNodes(0).InnerText)
                                        Else
                                            out.Add(valueN.ChildNodes(0).ChildNodes(0).ChildNodes(j).InnerText)
                                        End If
                                    Next

                                End If

                                aOut = CType(out.ToArray(GetType(String)), String())
                                p.categories = aOut

                        End Select

                    Next

                    If (CheckMetaWeblogSecurity(username, pword)) Then
                        oBlog = New Content.Blog(Me.RequestInformationRef)
                    End If

                    ' newPost passes the blog id rather than a post id; all other arguments follow
                    ' the editPost pattern.
                    xResponse = oBlog.response_newPost(blogid, username, pword, p, publish)

            End Select

        Catch ex As Exception


            ' Return below is reached only if ThrowException returns normally. In that case the
            ' caller gets whatever xResponse held at that point, possibly the empty initial
            ' document.
            EkException.ThrowException(ex)

        End Try

        Return xResponse

    End Function

    ''' <summary>
    ''' Returns a blog given a blog ID and an optional StartDate.
    ''' </summary>
    ''' <returns>BlogData Object</returns>
    ''' 
    Public Function BlogObject(ByVal BlogID As Long, ByVal StartDate As Date) As Jallavik.Cms.BlogData
        ' Passes -1 for posts visible and uses the current ContentLanguage, then reaches the
        ' five-argument overload with analytics off.
        Return BlogObject(BlogID, StartDate, -1, Me.ContentLanguage)
    End Function

    ''' <summary>
    ''' Returns a blog given a blogID
    ''' </summary>
    ''' <returns>BlogData Object</returns>
    ''' 
    Public Function BlogObject(ByVal BlogID As Long) As Jallavik.Cms.BlogData
        ' Uses the current UTC moment as the start date, which the full overload truncates to its
        ' date part.
        Return BlogObject(BlogID, Date.UtcNow, -1, Me.ContentLanguage)
    End Function

    ''' <summary>
    ''' Deletes a blog
    ''' </summary>
    ''' 
    Public Sub DeleteBlog(ByVal BlogID As Long)

        Try
            ' Delegates entirely to EkContentRef; any failure is forwarded to
            ' EkException.ThrowException.
            Me.EkContentRef.DeleteBlog(BlogID)

        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Returns a blog with Blog ID given a StartDate and the number of posts to be displayed.
    ''' </summary>
    ''' <param name="Postsvisible">Number of posts to be displayed.</param>
    ''' <returns>BlogData Object</returns>
    ''' 
    Public Function BlogObject(ByVal BlogID As Long, ByVal StartDate As Date, ByVal Postsvisible As Integer, ByVal LanguageID As Integer) As Jallavik.Cms.BlogData
        ' Fixes IncludeAnalytics to False, so callers of this overload get no per-post view or
        ' comment counts.
        Return BlogObject(BlogID, StartDate, Postsvisible, LanguageID, False)
    End Function

    ''' <summary>
    ''' Returns a blog with Blog ID given a StartDate and the number of posts to be displayed.
    ''' </summary>
    ''' <param name="Postsvisible">Number of posts to be displayed.</param>
    ''' <param name="IncludeAnalytics">Whether to include number of views and comments per post.</param>
    ''' <returns>BlogData Object</returns>
    Public Function BlogObject(ByVal BlogID As Long, ByVal StartDate As Date, ByVal Postsvisible As Integer, ByVal LanguageID As Integer, ByVal IncludeAnalytics As Boolean) As Jallavik.Cms.BlogData
        Dim b As New BlogData
        Dim sDate As String = ""
        Try
            ' .Date drops the time of day, and ToString then formats that midnight value in the
            ' current culture. An input of 3:45 PM on a given day becomes that day at 00:00.
            sDate = StartDate.Date.ToString
            ' The date is passed as text along with BlogStartDateRange.Day. The remaining 0, 0
            ' arguments are passed as literals.
            b = Me.EkContentRef.GetBlog(BlogID, sDate, Postsvisible, LanguageID, BlogStartDateRange.Day, 0, 0, IncludeAnalytics)

        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally

        End Try
        ' If ThrowException returns instead of throwing, b is still the freshly constructed
        ' BlogData rather than Nothing.
        Return (b)
    End Function

    ''' <summary>
    ''' Builds a BlogData from a folder already in hand, copying its folder fields and adding blog
    ''' settings read by folder id. The result is Nothing when no blog settings exist for that
    ''' folder.
    ''' </summary>
    Public Function BlogObject(ByVal folder_data As Jallavik.Cms.FolderData) As Jallavik.Cms.BlogData
        Dim b As BlogData = New BlogData
        Dim info As Collection = New Collection
        Try
            ' info is a VB Collection keyed by names such as "blogtitle" and "postsvisible". An
            ' empty or missing collection means the folder is not treated as a blog.
            info = Me.EkContentRef.GetBlogData(folder_data.Id)
            If Not (info Is Nothing) AndAlso (info.Count > 0) Then
                b.ApprovalMethod = folder_data.ApprovalMethod
                b.ChildFolders = folder_data.ChildFolders
                b.Description = folder_data.Description
                b.FolderType = folder_data.FolderType
                b.HasChildren = folder_data.HasChildren
                b.Id = folder_data.Id
                b.Inherited = folder_data.Inherited
                b.InheritedFrom = folder_data.InheritedFrom
                b.MetaInherited = folder_data.MetaInherited
                b.MetaInheritedFrom = folder_data.MetaInheritedFrom
                b.Name = folder_data.Name
                b.NameWithPath = folder_data.NameWithPath
                b.ParentId = folder_data.ParentId
                b.Permissions = folder_data.Permissions
                b.PrivateContent = folder_data.PrivateContent
                b.PublishPdfActive = folder_data.PublishPdfActive
                b.PublishPdfEnabled = folder_data.PublishPdfEnabled
                b.StyleSheet = folder_data.StyleSheet
                b.StyleSheetInherited = folder_data.StyleSheetInherited
                b.TemplateFileName = folder_data.TemplateFileName
                b.TemplateId = folder_data.TemplateId
                b.TemplateInherited = folder_data.TemplateInherited
                b.TotalContent = folder_data.TotalContent
                b.UpdatedContent = folder_data.UpdatedContent
                b.XmlConfiguration = folder_data.XmlConfiguration
                b.XmlInherited = folder_data.XmlInherited
                b.XmlInheritedFrom = folder_data.XmlInheritedFrom
                b.Title = info.Item("blogtitle")
                ' Tagline has no separate source here; it repeats the folder Description.
                b.Tagline = folder_data.Description
                b.PostsVisible = info.Item("postsvisible")
                b.EnableComments = info.Item("enablecomments")
                b.ModerateComments = info.Item("moderatecomments")
                b.RequiresAuthentication = info.Item("requireauthentication")
                b.NotifyURL = info.Item("notifyurl")
                ' Categories are held as one semicolon-separated string, so "News;Tech" becomes
                ' {"News", "Tech"}. An empty string gives a one-element array holding "".
                Dim cats() As String = Split(info.Item("categories"), ";")
                b.Categories = cats
                Dim br As New BlogRoll
                ' The blog roll is a second lookup by the same folder id, made only when blog
                ' settings exist.
                br = Me.BlogRoll(folder_data.Id)
                b.BlogRoll = br
            Else
                ' Callers must check for Nothing: no blog data for the folder is reported as
                ' Nothing, not as an empty BlogData.
                b = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
        Return b
    End Function

    ''' <summary>
    ''' Returns the post's categories as an HTML fragment, or an empty string when it has none.
    ''' Entries are HTML-encoded and comma-separated inside a span with class "tags".
    ''' </summary>
    Public Function GetBlogPostCategoryForContent(ByVal contentId As Long) As String
        Dim cats() As String = Me.EkContentRef.GetBlogPostCategoryForContent(contentId)
        Dim sb As New System.Text.StringBuilder
        Dim bContentHasCategories As Boolean = False
        Dim strOutput As String = String.Empty

        If ((Not (cats Is Nothing)) AndAlso (cats.Length > 0)) Then
            For i As Integer = 0 To cats.Length - 1
                If (cats(i).Length > 0) Then
                    ' Occurrences of ~@~@~ are turned into semicolons before encoding. Encoding
                    ' keeps category text from injecting markup into the span.
                    sb.Append(HttpUtility.HtmlEncode(cats(i).Replace("~@~@~", ";")))
                    ' The separator is skipped only for the last index, so an empty final entry
                    ' leaves a trailing ", ". Example: {"News", "Tech", ""} builds "News, Tech, ",
                    ' which Trim and TrimEnd below reduce to "News, Tech". An empty middle entry
                    ' adds nothing, so {"A", "", "B"} gives "A, B".
                    If (i <> cats.Length - 1) Then
                        sb.Append(", ")
                    End If
                    ' The flag tracks whether any entry was non-empty. An array of only empty
                    ' strings therefore returns "" instead of an empty "()" span.
                    bContentHasCategories = True
                End If
            Next
            If (bContentHasCategories) Then
                ' Produces, for example, <span class="tags">(News, Tech)</span>.
                strOutput = "<span class=" & """tags"">("
                strOutput += sb.ToString().Trim().TrimEnd(System.Convert.ToChar(","))
                strOutput += ")</span>"
            End If
        End If
        Return strOutput
    End Function

    Public Function GetBlogDataForPost(ByVal post_id As Long) As BlogData
        ' A language of 0 means no language switch in the overload below.
        Return (GetBlogDataForPost(post_id, 0))
    End Function

    Public Function GetBlogDataForPost(ByVal post_id As Long, ByVal langID As Integer) As BlogData
        Dim b As New BlogData
        Try
            Dim contentRef As Jallavik.Cms.Content.EkContent = Me.EkContentRef
            ' Only values other than 0 and -1 change the language. The new value is written to
            ' contentRef.RequestInformation and remains set there after this method returns.
            If (langID <> 0) AndAlso (langID <> -1) Then
                Dim currentLang As Integer = contentRef.RequestInformation.ContentLanguage
                contentRef.RequestInformation.ContentLanguage = langID
            End If
            ' The lookup runs under whatever ContentLanguage contentRef.RequestInformation holds
            ' at this point, including a value just set above.
            b = contentRef.GetBlogDataForPost(post_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (b)
    End Function

#End Region


End Class
