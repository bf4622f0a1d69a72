Imports System.Collections.Specialized
Imports System.Web
Imports Jallavik.Cms.Common
Imports System.Web.UI.WebControls
Imports Jallavik.Cms.BusinessObjects.Memberships
Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider



#Region "Blog"

    ''' <summary>
    ''' Builds the HTML for a blog's list of posts, or for one post with its comments, and returns
    ''' it as a string. When _Blog is Nothing it returns an empty string. It also changes its
    ''' inputs: customparams gets a "blog" entry, and _Blog.Content is cut down to the posts that
    ''' passed the filters. MaxNumber picks how posts are chosen. 0 takes every post created on or
    ''' before DateToStart. A positive value caps that count. -3 caps it at PostsVisible. -1 matches
    ''' the exact day, -2 the month and -4 the year. A nonzero DisplayPost picks one post by Id.
    ''' </summary>
    Public Function GetBlogEntries(ByVal _Blog As BlogData, ByVal DateToStart As Date, ByVal MaxNumber As Integer, ByVal _ShowTitle As Boolean, ByVal DisplayPost As Long, ByVal scUniqueID As String, ByRef customparams As System.Collections.Hashtable, ByVal langID As Integer) As String
        Dim sb As New System.Text.StringBuilder
        Dim Posts As BlogPostData()
        Dim CategoryFound As Boolean = False
        Dim TagFound As Boolean = False
        ' Holds the day of the previous rendered post. Its starting value is replaced when the
        ' first post is rendered.
        Dim LastDateCheck As Date = Date.UtcNow
        ' Per-post flag: True when the current post passes the date, count and category filters.
        ' It is cleared at the top of every iteration.
        Dim FirstDateInvocation As Boolean = False
        Dim DateToCheck As New Date
        Dim sOut As String = ""
        ' Decides whether the comment form is written. The authentication checks in single-post
        ' mode reset it before it is read.
        Dim login As Boolean = True
        ' The commenter's name and email come from the active user record when someone is logged
        ' in. They override the form values when a comment is saved and prefill the anonymous
        ' form.
        Dim sName As String = ""
        Dim sEmail As String = ""
        Dim filterCategoryName As String = ""
        Dim filterCategory As Boolean = False
        Dim Addquerystring As String = ""
        Dim configs() As XmlConfigData = Nothing
        Dim urlPath As String = ""
        ' Taxonomy suffix added only to the editor popup URLs. It is already written with "&amp;"
        ' because it ends up inside an onclick attribute.
        Dim sTaxID As String = String.Empty
        Try
            If Not _Blog Is Nothing Then
                If customparams.ContainsKey("SelTaxonomyID") Then
                    sTaxID = "&amp;SelTaxonomyID=" & customparams("SelTaxonomyID").ToString()
                End If
                ' The page URL used to build links for membership users and the delete link. It
                ' stays empty when the caller gives none.
                If EkFunctions.DoesKeyExist(customparams, "urlpath") = True Then
                    urlPath = CType(customparams.Item("urlpath"), String)
                End If
                ' Hashtable.Add throws on a duplicate key, so any earlier "blog" entry is removed
                ' first. The caller's table keeps this blog after the call.
                If EkFunctions.DoesKeyExist(customparams, "blog") = True Then
                    customparams.Remove("blog")
                End If
                customparams.Add("blog", _Blog)
                ' Default Add-post link, a query string made of configurable parameter names. If
                ' GetCustomValue returns the given defaults and BlogID is 12, this gives
                ' "?g=addedit&ContType=1&blogid=12". HtmlEncode then writes each "&" as "&amp;".
                ' The branches below may replace it with an editor popup link.
                Addquerystring = "?" & EkFunctions.HtmlEncode(GetCustomValue("DynamicDisplayModeParameter", "g", customparams) & "=addedit&" & _
                                                             GetCustomValue("DynamicContentTypeParameter", "ContType", customparams) & "=1&" & _
                                                             GetCustomValue("dynamicparameter", "blogid", customparams) & "=" & _
                                                         _Blog.BlogID & GetCustomValue("ExternalQuerystringValues", "", customparams))
                ' Writes the stylesheet path between "style-" and "-style" markers inside an HTML
                ' comment rather than as a link tag.
                sb.Append("<!-- style-" & SitePath & _Blog.StyleSheet & "-style -->")
                sb.Append("<div class=""blogEntries"">")
                ' The title and tagline header is written only when the caller asks for it.
                If (True = _ShowTitle) Then
                    sb.Append("<div class=""blogHeader"">")
                    sb.Append("   <h1 class=""blogTitle"">" & _Blog.Title & "</h1>")
                    sb.Append("   <h2 class=""blogSubhead"">" & _Blog.Tagline & "</h2>")
                    sb.Append("</div>")
                End If

                ' The blog ID is used as the folder ID. These configs decide the Add link's editor
                ' type here, and the XSLT used to render post bodies further down.
                configs = EkContentRef.GetEnabledXmlConfigsByFolder(_Blog.BlogID)
                ' The Add link appears only in list mode (DisplayPost = 0), for a logged-in user,
                ' when customparams has "Add" set to True and the page is not in preview mode.
                If (UserId > 0 And DisplayPost = 0 And (customparams.ContainsKey("Add") AndAlso customparams.Item("Add") = True)) AndAlso Not RequestInformationRef.PreviewMode Then
                    ' When unformatted content is allowed, the popup opens the editor with xid=0.
                    ' Otherwise the branch below looks for the folder's default XML config.
                    If Jallavik.Cms.Common.EkConstants.IsNonFormattedContentAllowed(configs) Then

                        ' CMS users with a live HTTP context get a popup into editarea.aspx.
                        ' Membership users, or calls without a context, get a link under urlpath
                        ' instead.
                        If RequestInformationRef.IsMembershipUser = 0 AndAlso EkFunctions.IsContextValid Then
                            ' VB turns the Integer into a Boolean, so any nonzero langID is used
                            ' as the editor language and 0 falls back to ContentLanguage.
                            If langID Then
                                ' The href becomes the current page plus "#". The embedded quote
                                ' closes the href so that an onclick attribute opens the editor
                                ' popup and cancels the navigation.
                                Addquerystring = HttpContext.Current.Request.Url.PathAndQuery & "#"" onclick=""EkTbWebMenuPopUpWindow('" & _
                                            ApplicationPath & "editarea.aspx?ContType=1&amp;LangType=" & langID & "&amp;id=" & _
                                            _Blog.BlogID & sTaxID & "&amp;type=add&amp;xid=" & "0" & "', 'Add','900','580', 1, 1);return false;"""
                            Else
                                Addquerystring = HttpContext.Current.Request.Url.PathAndQuery & "#"" onclick=""EkTbWebMenuPopUpWindow('" & _
                                            ApplicationPath & "editarea.aspx?ContType=1&amp;LangType=" & ContentLanguage & "&amp;id=" & _
                                            _Blog.BlogID & sTaxID & "&amp;type=add&amp;xid=" & "0" & "', 'Add','900','580', 1, 1);return false;"""
                            End If
                        Else
                            ' Hashtable.Item returns Nothing for a missing key, and "&" treats
                            ' Nothing as an empty string. Without urlpath the link is just the
                            ' query string.
                            Addquerystring = customparams.Item("urlpath") & Addquerystring
                        End If
                        sb.Append("<div class=""blogCommands""><a href=""" & Addquerystring & """><br />" & EkMsgRef.GetMessage("btn add blogpost") & "<br /><br /></a></div>")

                    ElseIf RequestInformationRef.IsMembershipUser = 0 Then
                        ' Every config is checked, and the last default config found sets the
                        ' popup URL with its own xid. If none matches, the link keeps the
                        ' query-string form from the start of the method.
                        For Each config As XmlConfigData In configs
                            If Jallavik.Cms.Common.EkConstants.IsDefaultXmlConfig(config.Id, configs) AndAlso EkFunctions.IsContextValid Then
                                If langID Then
                                    Addquerystring = HttpContext.Current.Request.Url.PathAndQuery & "#"" onclick=""EkTbWebMenuPopUpWindow('" & _
                                                   ApplicationPath & "editarea.aspx?ContType=1&amp;LangType=" & langID & "&amp;xid=" & config.Id & "&amp;id=" & _
                                                   _Blog.BlogID & sTaxID & "&amp;type=add', 'Add','900','580', 1, 1);return false;"""
                                Else
                                    Addquerystring = HttpContext.Current.Request.Url.PathAndQuery & "#"" onclick=""EkTbWebMenuPopUpWindow('" & _
                                                  ApplicationPath & "editarea.aspx?ContType=1&amp;LangType=" & ContentLanguage & "&amp;xid=" & config.Id & "&amp;id=" & _
                                                  _Blog.BlogID & sTaxID & "&amp;type=add', 'Add','900','580', 1, 1);return false;"""
                                End If
                            End If
                        Next
                        ' This link is written even when no default config matched the loop above.
                        sb.Append("<div class=""blogCommands""><a href=""" & Addquerystring & """><br />" & EkMsgRef.GetMessage("btn add blogpost") & "<br /><br /></a></div>")
                    End If
                End If

                ' A non-empty "category" entry turns on category filtering. Posts are then kept
                ' only if one of their categories matches that name.
                If (customparams.ContainsKey("category") AndAlso customparams.Item("category") <> "") Then
                    filterCategoryName = customparams.Item("category")
                    filterCategory = True
                End If
                ' Posts and _Blog.Content point to the same array. Setting Posts(i) to Nothing
                ' near the end of the loop therefore empties that slot in _Blog.Content, which the
                ' cleanup after the loop depends on.
                Posts = _Blog.Content
                If (Not _Blog.Content Is Nothing) Then
                    Dim ci As System.Globalization.CultureInfo
                    ' ContentLanguage is used as a culture LCID. An invalid value falls back to US
                    ' English (LCID 1033), so date formatting below always has a culture.
                    Try
                        ci = New System.Globalization.CultureInfo(Me.ContentLanguage, False)
                    Catch ex As Exception
                        ci = New System.Globalization.CultureInfo(1033, False)
                    End Try

                    Dim dtfi As New System.Globalization.DateTimeFormatInfo
                    Dim tmpevent As New System.Globalization.DateTimeFormatInfo
                    Dim tmpserver As System.Globalization.DateTimeFormatInfo = System.Globalization.DateTimeFormatInfo.CurrentInfo
                    ' This culture's short date and time patterns format the footer dates and the
                    ' comment dates.
                    dtfi = ci.DateTimeFormat
                    ' Counts the posts rendered so far, and is compared against MaxNumber or
                    ' PostsVisible. It grows before a post's markup is complete, so a post whose
                    ' rendering fails still counts.
                    Dim UpdateCnt As Integer = 0

                    For i = 0 To _Blog.Content.Length - 1

                        Dim titleout As String = ""
                        FirstDateInvocation = False

                        ' TimeSpan.Days truncates toward zero. If DateToStart is midnight, a post
                        ' created at 15:00 that day gives -15 hours, Days 0, and is included. A
                        ' post created at 01:00 the next day gives -25 hours, Days -1, and is
                        ' excluded.
                        If MaxNumber = 0 Then
                            If DateToStart.Date.Subtract(_Blog.Content(i).DateCreated).Days >= 0 Then
                                FirstDateInvocation = True
                            End If
                        ElseIf ((MaxNumber > 0) And (UpdateCnt < MaxNumber)) Or ((MaxNumber = -3) And (UpdateCnt < _Blog.PostsVisible)) Then
                            If DateToStart.Date.Subtract(_Blog.Content(i).DateCreated).Days >= 0 Then
                                FirstDateInvocation = True
                            End If
                        ElseIf (MaxNumber = -1 OrElse (_Blog.PostsVisible = -1 AndAlso MaxNumber = -3)) Then
                            ' Both sides are reduced to their date part, so CompareTo returns 0
                            ' only for posts created on the same calendar day as DateToStart.
                            If DateToStart.Date.CompareTo(_Blog.Content(i).DateCreated.Date) = 0 Then
                                FirstDateInvocation = True
                            End If
                        ElseIf (MaxNumber = -2) Then
                            ' Month mode: same month and year, except a post created exactly at
                            ' DateToStart's midnight. There the difference is TimeSpan.Zero, so it
                            ' is left out; a post one second later is included.
                            If (((Not (DateToStart.Date.Subtract(_Blog.Content(i).DateCreated) = TimeSpan.Zero)) And ((_Blog.Content(i).DateCreated.Month = DateToStart.Date.Month) And (_Blog.Content(i).DateCreated.Year = DateToStart.Date.Year)))) Then
                                FirstDateInvocation = True
                            End If

                        ElseIf (MaxNumber = -4) Then
                            ' Year mode uses the same rule as month mode: same year, but a post
                            ' stamped exactly at DateToStart's midnight is left out.
                            If (((Not (DateToStart.Date.Subtract(_Blog.Content(i).DateCreated) = TimeSpan.Zero)) And ((_Blog.Content(i).DateCreated.Year = DateToStart.Date.Year)))) Then
                                FirstDateInvocation = True
                            End If
                        End If

                        ' A post goes on when it passes the filters in list mode, or when its Id
                        ' equals DisplayPost. In single-post mode the date flag is ignored,
                        ' because DisplayPost = 0 is false.
                        If (DisplayPost = 0 And FirstDateInvocation = True) Or (DisplayPost = _Blog.Content(i).Id) Then
                            ' With a category filter, the date result is dropped. The post is kept
                            ' only if the category loop below finds a match. A DisplayPost match
                            ' is still rendered either way.
                            If filterCategory = True Then
                                FirstDateInvocation = False
                            End If
                            ' Builds the "(cat1, cat2)" label shown under the title. The same pass
                            ' checks the category filter.
                            If Not Posts(i).Categories Is Nothing Then
                                If Posts(i).Categories.Length > 0 Then
                                    Dim sCatString As New System.Text.StringBuilder
                                    For k = 0 To Posts(i).Categories.Length - 1
                                        ' Empty category strings are skipped: they get no text and
                                        ' cannot match the filter.
                                        If Posts(i).Categories(k).ToString.Length > 0 Then
                                            Dim sCat As String = ""
                                            ' Stored category names use "~@~@~" where a ";" should
                                            ' appear. The display text and the filter both use the
                                            ' restored form.
                                            sCat = Posts(i).Categories(k).ToString.Replace("~@~@~", ";")
                                            sCatString.Append(sCat)
                                            ' A separator follows every non-empty entry except the
                                            ' one at the last index of the array.
                                            If k <> Posts(i).Categories.Length - 1 Then
                                                sCatString.Append(", ")
                                            End If
                                            ' This flag is not cleared until a post is actually
                                            ' rendered. The tag span depends on it having been set
                                            ' during this or an earlier loop.
                                            CategoryFound = True
                                            ' Case-insensitive match on trimmed text. A filter of
                                            ' " News " matches a category "news".
                                            If (filterCategory And filterCategoryName.ToLower.Trim = sCat.ToLower.Trim) Then
                                                FirstDateInvocation = True
                                            End If
                                        End If
                                    Next
                                    If CategoryFound Then
                                        titleout = "<span class=""tags"">("
                                        titleout += sCatString.ToString
                                        titleout += ")</span>"
                                    End If
                                End If
                            End If
                        End If

                        ' The filter is evaluated again after the category pass may have changed
                        ' the flag. Posts that fail are set to Nothing in the Else branch so the
                        ' cleanup step drops them.
                        If (DisplayPost = 0 And FirstDateInvocation = True) Or (DisplayPost = _Blog.Content(i).Id) Then

                            ' Errors while rendering one post are swallowed so the remaining posts
                            ' still render. Markup already appended for the failing post stays in
                            ' the builder.
                            Try
                                ' Cleared here so the next post's category label starts from a
                                ' clean flag.
                                CategoryFound = False
                                'if first time when running the loop, get first date
                                If Not TagFound Then
                                    'get first date
                                    LastDateCheck = New DateTime(Posts(i).DateCreated.Year, Posts(i).DateCreated.Month, Posts(i).DateCreated.Day)
                                    ' Marks that the first rendered post has been seen, so later
                                    ' posts take the Else branch.
                                    TagFound = True
                                Else
                                    'need to check against firstdate
                                    DateToCheck = New DateTime(LastDateCheck.Year, LastDateCheck.Month, LastDateCheck.Day)

                                    LastDateCheck = New DateTime(Posts(i).DateCreated.Year, Posts(i).DateCreated.Month, Posts(i).DateCreated.Day)


                                    LastDateCheck.Equals(DateToCheck.Date)
                                End If

                                ' Counted here, before the markup, so this post counts toward
                                ' MaxNumber or PostsVisible even if a later step throws.
                                UpdateCnt += 1
                                sb.Append("<div class=""entry"">")
                                sb.Append("<h3 class=""entryTitle""><a href=""")
                                ' Asset posts (content type 8, or a type whose name is "Assets")
                                ' link straight to DownloadAsset.aspx by Id. All other posts link
                                ' through their quick link as adjusted by UpdateBlogQuickLink.
                                If _Blog.Content(i).ContentType = 8 Or _Blog.Content(i).ContentType.ToString = "Assets" Then
                                    ' 17768: Blog post with Asset does not open correctly
                                    sb.Append(AppPath & "DownloadAsset.aspx?id=" & _Blog.Content(i).Id.ToString)
                                Else
                                    sb.Append(UpdateBlogQuickLink(_Blog.Content(i).QuickLink, customparams))
                                End If
                                sb.Append("""" & " >")
                                ' The title is written as stored, except that a double-encoded
                                ' apostrophe is turned into a single entity with a space before
                                ' it. For example, "Bob&amp;#39;s" becomes "Bob &#39;s".
                                Dim decodedTitle As String = Posts(i).Title
                                decodedTitle = decodedTitle.Replace("&amp;#39;", " &#39;")
                                sOut = decodedTitle
                                sb.Append(sOut & "</a></h3>")
                                sb.Append(titleout)
                                Dim editpost As String = ""
                                Dim deletepost As String = ""
                                ' The subscribe, edit and delete controls appear only for a
                                ' logged-in user and only when no "badlinkreport" cookie is
                                ' present.
                                If GetCookieValue("badlinkreport") Is Nothing AndAlso UserId > 0 Then
                                    ' When comments are enabled, an email icon links to the
                                    ' notification display mode for this post (object type
                                    ' blogpost) and its blog.
                                    If _Blog.EnableComments Then
                                        sb.Append("&nbsp;<a href=""" & customparams.Item("urlpath") & "?" & _
                                                  GetCustomValue("DynamicDisplayModeParameter", "g", customparams) & "=notification&amp;" & _
                                                  GetCustomValue("DynamicObjectIdParameter", "objectid", customparams) & "=" & _
                                                  _Blog.Content(i).Id.ToString & "&amp;" & _
                                                  GetCustomValue("DynamicObjectTypeParameter", "objecttype", customparams) & "=blogpost&amp;" & _
                                                  GetCustomValue("dynamicparameter", "blogid", customparams) & "=" & _
                                                  _Blog.BlogID & GetCustomValue("ExternalQuerystringValues", "", customparams))
                                        sb.Append("""><span class=""eksubscribelink""><img border=""0"" align=""absmiddle"" src='" & AppImgPath & "icon_email.gif'/></span></a>")
                                    End If

                                    ' The edit link needs customparams "Edit" set to True, an
                                    ' Approved post and no preview mode. Posts in other states get
                                    ' no edit control.
                                    If (customparams.ContainsKey("Edit") AndAlso customparams.Item("Edit") = True And _Blog.Content(i).Status = EkEnumeration.ItemStatus.Approved) AndAlso Not RequestInformationRef.PreviewMode Then
                                        sb.Append("&nbsp;")
                                        ' The query-string form is kept only for membership users.
                                        ' For CMS users it is replaced below by an editor popup.
                                        editpost = "?" & GetCustomValue("DynamicDisplayModeParameter", "g", customparams) & "=addedit&amp;" & _
                                                 GetCustomValue("postparameter", "id", customparams) & "=" & _
                                                _Blog.Content(i).Id.ToString & "&amp;" & _
                                                GetCustomValue("dynamicparameter", "blogid", customparams) & "=" & _
                                                 _Blog.BlogID & GetCustomValue("ExternalQuerystringValues", "", customparams)
                                        If (RequestInformationRef.IsMembershipUser = 0) Then
                                            ' The CMS editor opens in update mode for this post's
                                            ' own language and Id, not the page's language.
                                            editpost = "#"" onclick=""EkTbWebMenuPopUpWindow('" & ApplicationPath & "editarea.aspx?LangType=" & _Blog.Content(i).Language & "&amp;id=" & _Blog.Content(i).Id & "&amp;type=update', 'Edit','900','580', 1, 1);return false;"""
                                            sb.Append("<span class=""ekeditpost""><a href=""" & editpost & """>" & EkMsgRef.GetMessage("generic edit title") & "</a></span>")
                                        Else
                                            ' Membership users edit through the site page at
                                            ' urlpath, carrying the display-mode, post-id and
                                            ' blog-id parameters.
                                            editpost = customparams.Item("urlpath") & editpost
                                            sb.Append("<span class=""ekeditpost""><a href=""" & editpost & """>" & EkMsgRef.GetMessage("generic edit title") & "</a></span>")
                                        End If
                                    End If

                                    If (customparams.ContainsKey("Delete") AndAlso customparams.Item("Delete") = True And _Blog.Content(i).Status = EkEnumeration.ItemStatus.Approved) AndAlso Not RequestInformationRef.PreviewMode Then
                                        sb.Append("&nbsp;")
                                        ' The display-mode value is scUniqueID followed by
                                        ' "delblogpost", so it carries the ID of the control that
                                        ' wrote it. The separator depends on urlPath:
                                        ' "/blog.aspx?x=1" gets "&amp;", while "/blog.aspx" gets
                                        ' "?".
                                        deletepost = urlPath & IIf(urlPath.IndexOf("?") > -1, "&amp;", "?") & GetCustomValue("DynamicDisplayModeParameter", "g", customparams) & "=" & scUniqueID & "delblogpost&amp;" & GetCustomValue("postparameter", "id", customparams) & "=" & _Blog.Content(i).Id.ToString & "&amp;" & _
                                        GetCustomValue("dynamicparameter", "blogid", customparams) & "=" & _Blog.BlogID & GetCustomValue("ExternalQuerystringValues", "", customparams)
                                        ' The link asks for a browser confirm with a localized
                                        ' message. Cancelling returns false, which stops the
                                        ' navigation.
                                        sb.Append("<span class=""ekdeletepost""><a href=""" & deletepost & """ onclick=""return confirm('" & EkMsgRef.GetMessage("js confirm delete blog post") & "');"">" & EkMsgRef.GetMessage("generic delete title") & "</a></span>")
                                    End If
                                End If
                                ' The permalink is written for every rendered post and uses the
                                ' same asset/quick-link choice as the title.
                                sb.Append("&nbsp;<a title=""").Append(EkMsgRef.GetMessage("lbl perm link")).Append(""" href=""")
                                If _Blog.Content(i).ContentType = 8 Or _Blog.Content(i).ContentType.ToString = "Assets" Then

                                    ' 17768: Blog post with Asset does not open correctly
                                    sb.Append(AppPath & "DownloadAsset.aspx?id=" & _Blog.Content(i).Id.ToString)
                                Else
                                    sb.Append(UpdateBlogQuickLink(_Blog.Content(i).QuickLink, customparams))
                                End If
                                sb.Append(""" >")
                                sb.Append("<span class=""entrypermalink"">").Append(EkMsgRef.GetMessage("lbl perm link")).Append("</span>")
                                sb.Append("</a>")
                                ' In single-post mode, a "show all" link rebuilds the current
                                ' query string without the post-id parameter, which leads back to
                                ' the list.
                                If DisplayPost > 0 Then
                                    Dim quickbackKey = GetCustomValue("postparameter", "id", customparams)
                                    Dim quickbackVar = GetCustomValue("dynamicparameter", "blogid", customparams)
                                    Dim blogfoderandcurrentid As String = ""
                                    Dim QueryPrefix As String = "?"

                                    ' Without an HTTP context the collection stays empty. The link
                                    ' then gets an empty href, because the href is also written
                                    ' only when a context exists.
                                    Dim current As New NameValueCollection()
                                    If EkFunctions.IsContextValid() Then
                                        current = New NameValueCollection(HttpContext.Current.Request.QueryString)
                                    End If
                                    For Each key As String In current.AllKeys
                                        ' The key comparison ignores case, so "ID=42" is removed
                                        ' just as "id=42" would be.
                                        If key.ToLower() <> quickbackKey.ToLower() Then 'remove postparamter from query string
                                            ' NameValueCollection joins repeated keys with commas,
                                            ' and only the first value is kept. For
                                            ' "?blogid=5&blogid=7" the value "5,7" becomes
                                            ' "blogid=5".
                                            If current(key) IsNot Nothing AndAlso current(key).IndexOf(",") > -1 Then
                                                blogfoderandcurrentid &= (QueryPrefix + key) & "=" & Split(current(key), ",")(0)
                                            Else
                                                blogfoderandcurrentid &= (QueryPrefix + key) & "=" & current(key)
                                            End If
                                            ' The first kept key is prefixed with "?" and the rest
                                            ' with "&". With postparameter "id", "?blogid=5&id=42"
                                            ' becomes "?blogid=5".
                                            QueryPrefix = "&"
                                        End If
                                    Next

                                    sb.Append("&nbsp;&nbsp;&nbsp;<a class=""showallblogpostslink"" title=""").Append(EkMsgRef.GetMessage("lbl notificationtype all")).Append(""" href=""")

                                    If EkFunctions.IsContextValid() Then
                                        ' The whole path and query are HTML-encoded here, so the
                                        ' "&" separators built above come out as "&amp;" in the
                                        ' attribute.
                                        sb.Append(EkFunctions.HtmlEncode(HttpContext.Current.Request.Url.LocalPath & blogfoderandcurrentid))
                                    End If
                                    sb.Append(""" >")

                                    sb.Append("<span class=""showallblogposts"">").Append(EkMsgRef.GetMessage("lbl notificationtype all")).Append("</span>")
                                    sb.Append("</a>")
                                End If

                                sb.Append("<div class=""entryBody"">")
                                Dim PackageDisplayXslt As String = ""
                                ' Only Content and Forms posts bound to an XML config
                                ' (XMLCollectionID > 0) are transformed. Everything else is
                                ' written as raw Html.
                                If (_Blog.Content(i).ContentType = EkEnumeration.CMSContentType.Content Or _Blog.Content(i).ContentType = EkEnumeration.CMSContentType.Forms) Then
                                    ' When no loaded config has the post's XMLCollectionID, the
                                    ' loop ends without appending anything, and the entry body
                                    ' stays empty.
                                    If _Blog.Content(i).XMLCollectionID > 0 AndAlso Not configs Is Nothing Then
                                        For c As Integer = 0 To configs.Length - 1
                                            If configs(c).Id = _Blog.Content(i).XMLCollectionID Then
                                                Dim xsltType As String = configs(c).DefaultXslt

                                                ' A DefaultXslt of "1" to "5" picks the numbered
                                                ' stylesheet "Xslt1" to "Xslt5" from the config. Any
                                                ' other value uses the config's package display XSLT
                                                ' instead.
                                                If xsltType = "1" OrElse xsltType = "2" OrElse xsltType = "3" _
                                                    OrElse xsltType = "4" OrElse xsltType = "5" Then
                                                    Dim xsltIndex As Integer = CInt(configs(c).DefaultXslt)
                                                    ' VB compares an Integer with Nothing as 0, so this
                                                    ' checks for a non-empty physical path. If the path
                                                    ' is empty, the logical path is used.
                                                    If Len(configs(c).PhysPathComplete("Xslt" & xsltIndex)) <> Nothing Then
                                                        PackageDisplayXslt = configs(c).PhysPathComplete("Xslt" & xsltIndex)
                                                    Else
                                                        PackageDisplayXslt = configs(c).LogicalPathComplete("Xslt" & xsltIndex)
                                                    End If
                                                    ' Each doubled backslash is reduced to one, so
                                                    ' "a\\b\\c.xsl" becomes "a\b\c.xsl" before the
                                                    ' transform loads the file.
                                                    If PackageDisplayXslt.Contains("\\") Then
                                                        PackageDisplayXslt = PackageDisplayXslt.Replace("\\", "\")
                                                    End If
                                                    sb.Append(TransformXSLT(_Blog.Content(i).Html, PackageDisplayXslt))
                                                Else
                                                    ' The package XSLT's id variable is rewritten to add
                                                    ' the post Id. With Id 42 it becomes
                                                    ' concat(generate-id($date),42), so generated ids
                                                    ' differ between posts on one page. Only this exact
                                                    ' text is replaced.
                                                    PackageDisplayXslt = configs(c).PackageDisplayXslt.Replace("<xsl:variable name=""id"" select=""generate-id($date)"" />", "<xsl:variable name=""id"" select=""concat(generate-id($date)," & _Blog.Content(i).Id.ToString & ")""/>")
                                                    sb.Append(TransformXsltPackage(_Blog.Content(i).Html, PackageDisplayXslt, False))
                                                End If
                                                ' The first config whose Id matches is used, and the
                                                ' rest are not checked.
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        sb.Append(_Blog.Content(i).Html)
                                    End If
                                Else
                                    sb.Append(_Blog.Content(i).Html)
                                End If
                                sb.Append("</div>")
                                ' The responsive-image script is written once for each post whose
                                ' Html contains the marker class, so a page may include it several
                                ' times.
                                If _Blog.Content(i).Html.Contains("jallavik-responsive-imageset") Then
                                    'Script for Jallavik Responsive ImageSet
                                    sb.AppendLine("<script language=""javascript"" type=""text/javascript"" src=""" & AppPath & "FrameworkUI/js/Jallavik/Controls/ZenteTo/Editor/Aloha/lib/vendor/jallavik/jquerypicture/jquery-picture-min.js""></script>")
                                    sb.AppendLine("<script language=""javascript"" type=""text/javascript"">")
                                    sb.AppendLine("<!-- ")
                                    sb.AppendLine("$jallavik('.jallavik-responsive-imageset').picture();$jallavik('.jallavik-responsive-imageset img').css('max-width','100%');")
                                    sb.AppendLine("//-->")
                                    sb.AppendLine("</script>")
                                End If
                                sb.Append("<div class=""entryFooter"">")
                                ' Both timestamps are stored in UTC and converted to the current
                                ' user's time zone before they are formatted.
                                Dim EventDate As Date = EkFunctions.ConvertDateTimeUtcToClient(_Blog.Content(i).DateModified, Current.RequestInformationRef.UserTimeZone)
                                Dim EventDateCreated As Date = EkFunctions.ConvertDateTimeUtcToClient(_Blog.Content(i).DateCreated, Current.RequestInformationRef.UserTimeZone)
                                'Appropriate time is taken wherever required for Last modified date

                                If (_Blog.Content(i).DateModified > _Blog.Content(i).DateCreated.Add(New System.TimeSpan(0, 0, 10))) Then
                                    ' Posts changed more than 10 seconds after creation show "last
                                    ' edited by" with the modified time. If created at 10:00:00,
                                    ' an edit at 10:00:08 still shows "posted by", and one at
                                    ' 10:00:11 shows "last edited". Both forms show the creator's
                                    ' name.
                                    sb.Append(EkMsgRef.GetMessage("lbl last edited by")).Append(" " & Posts(i).CreatorDisplayName & " ").Append(EkMsgRef.GetMessage("lbl at")).Append(" ").Append(EventDate.ToString(dtfi.ShortDatePattern)).Append(" ").Append(EventDate.ToString(dtfi.ShortTimePattern)).Append(" ")
                                Else
                                    sb.Append(EkMsgRef.GetMessage("lbl posted by")).Append(" " & Posts(i).CreatorDisplayName & " ").Append(EkMsgRef.GetMessage("lbl at")).Append(" ").Append(EventDateCreated.ToString(dtfi.ShortDatePattern)).Append(" ").Append(EventDateCreated.ToString(dtfi.ShortTimePattern)).Append(" ")
                                End If
                                ' With comments enabled, list mode shows a comment-count link,
                                ' while single-post mode lists the comments and then writes the
                                ' form or thank-you message. Without comments, only the footer is
                                ' closed.
                                If _Blog.EnableComments Then
                                    Dim user As New Collection
                                    If DisplayPost = 0 Then

                                        sb.Append(" <a href=""")
                                        If _Blog.Content(i).ContentType = 8 Or _Blog.Content(i).ContentType.ToString = "Assets" Then

                                            ' 17768: Blog post with Asset does not open correctly
                                            sb.Append(AppPath & "DownloadAsset.aspx?id=" & _Blog.Content(i).Id)
                                        Else
                                            sb.Append(UpdateBlogQuickLink(_Blog.Content(i).QuickLink, customparams))
                                        End If
                                        sb.Append(""" >")


                                        ' A Nothing Comments array shows as zero. In both cases
                                        ' the footer div is closed here and the entry div
                                        ' afterwards.
                                        If Not Posts(i).Comments Is Nothing Then
                                            sb.Append(EkMsgRef.GetMessage("comments label") & " (" & Posts(i).Comments.Length.ToString & ")</a>")
                                            sb.Append("</div>")
                                        Else
                                            sb.Append(" ").Append(EkMsgRef.GetMessage("comments label")).Append(" (0)</a>")
                                            sb.Append("</div>")
                                        End If

                                    Else
                                        Dim loggedIn As Boolean = False
                                        ' Login state for the comment form is taken from CallerId.
                                        ' The owner controls and the comment author lookup use
                                        ' UserId instead.
                                        If RequestInformationRef.CallerId > 0 Then
                                            loggedIn = True
                                        End If
                                        sb.Append("</div>")
                                        'loop through comments if any and display them

                                        sb.Append("<br />")

                                        If Not Posts(i).Comments Is Nothing Then
                                            For j = 0 To Posts(i).Comments.Length - 1
                                                sb.Append("<table border=""0"" style=""table-layout: fixed;"" >")
                                                ' The message is HTML-encoded first and only then
                                                ' are newlines turned into "<br />", so the inserted
                                                ' tags are not escaped.
                                                sb.Append("<tr><td style=""word-wrap: break-word;"" >" & EkFunctions.HtmlEncode(Posts(i).Comments(j).Message).Replace(Environment.NewLine, "<br />"))
                                                sb.Append("<br/>").Append(EkMsgRef.GetMessage("lbl posted by")).Append(": " & EkFunctions.HtmlEncode(Posts(i).Comments(j).DisplayName))
                                                ' A homepage link is added only when the commenter
                                                ' supplied a non-empty URI. The URI is HTML-encoded
                                                ' and opens in a new window.
                                                If (Posts(i).Comments(j).URI.Length > 0) Then
                                                    sb.Append("(&nbsp;<a class=""blogpostvisit"" href=""" & EkFunctions.HtmlEncode(Posts(i).Comments(j).URI) & """ target=""_blank"">").Append(EkMsgRef.GetMessage("lbl visit")).Append("</a>&nbsp;)")
                                                End If
                                                ' Comment times are stored in UTC and shown in the
                                                ' user's time zone with the culture's short date and
                                                ' time patterns.
                                                sb.Append(" ").Append(EkMsgRef.GetMessage("lbl at")).Append(" " & EkFunctions.ConvertDateTimeUtcToClient(Posts(i).Comments(j).DateCreated, Current.RequestInformationRef.UserTimeZone).ToString(dtfi.ShortDatePattern)).Append(" ").Append(EkFunctions.ConvertDateTimeUtcToClient(Posts(i).Comments(j).DateCreated, Current.RequestInformationRef.UserTimeZone).ToString(dtfi.ShortTimePattern)).Append("<br/><br/>")
                                                sb.Append("</td></tr>")
                                                sb.Append("</table><br/>")
                                            Next
                                        End If

                                        ' Defines ekcommentvalidate, which the Post Comment button
                                        ' calls with scUniqueID. It is written for each post
                                        ' rendered in single-post mode.
                                        sb.Append("<script language=""javascript"" type=""text/javascript"">" & Environment.NewLine)
                                        sb.Append("<!-- " & Environment.NewLine)

                                        sb.Append("function ekcommentvalidate(uniqueid) {" & Environment.NewLine)
                                        sb.Append("     var sName = 'ekcommentname' + uniqueid;" & Environment.NewLine)
                                        sb.Append("     var sEmail = 'ekcommentemail' + uniqueid;" & Environment.NewLine)
                                        ' Anonymous visitors must fill in the name and email
                                        ' inputs. For logged-in users, fixed non-empty strings
                                        ' stand in, so only the comment text is checked.
                                        If Not loggedIn Then
                                            sb.Append("     var iNameLen = document.getElementById(sName).value;" & Environment.NewLine)
                                            sb.Append("     var iEmailLen = document.getElementById(sEmail).value;" & Environment.NewLine)
                                        Else
                                            sb.Append("     var iNameLen = ""looginuser"" ;" & Environment.NewLine)
                                            sb.Append("     var iEmailLen = ""email"" ;" & Environment.NewLine)
                                        End If
                                        sb.Append("     var sText = 'ekcommenttext' + uniqueid;" & Environment.NewLine)
                                        sb.Append("     var sHidden = 'ekcommenttext_hidden' + uniqueid;" & Environment.NewLine)
                                        sb.Append("     var iTextLen = document.getElementById(sText).value;" & Environment.NewLine)
                                        ' Each value is trimmed with a regex, and all three must
                                        ' be non-empty before anything is submitted.
                                        sb.Append("     if ((iNameLen.replace(/^\s+|\s+$/g,"""").length > 0) && (iEmailLen.replace(/^\s+|\s+$/g,"""").length > 0) && (iTextLen.replace(/^\s+|\s+$/g,"""").length > 0)) {" & Environment.NewLine)
                                        ' Every "<" in the text is replaced by "~~**~~" in the
                                        ' hidden field, and the visible textarea is emptied, so
                                        ' "a<b" is posted only as "a~~**~~b". The postback flag is
                                        ' set to 1 so the server treats the request as a submitted
                                        ' comment.
                                        sb.Append("         var rtExp = /</gi; ").Append(Environment.NewLine)
                                        sb.Append("         document.getElementById(sHidden).value = iTextLen.replace(rtExp,'~~**~~'); ").Append(Environment.NewLine)
                                        sb.Append("         document.getElementById(sText).value = '';" & Environment.NewLine)
                                        sb.Append("         document.getElementById('ekcommentpostback' + uniqueid).value = 1;" & Environment.NewLine)
                                        sb.Append("         return true;" & Environment.NewLine)
                                        sb.Append("     } else {" & Environment.NewLine)
                                        ' The alert text depends on login state, so logged-in
                                        ' users are not told to fill in name and email fields they
                                        ' cannot see.
                                        sb.Append("         alert('").Append(EkMsgRef.GetMessage(IIf(loggedIn = False, "js required comment fields", "js required comment fields2"))).Append("');" & Environment.NewLine)
                                        sb.Append("         return false;" & Environment.NewLine)
                                        sb.Append("     }" & Environment.NewLine)
                                        sb.Append("}" & Environment.NewLine)

                                        sb.Append("// -->" & Environment.NewLine)
                                        sb.Append("</script>" & Environment.NewLine)


                                        ' Whether a comment was submitted comes from the caller
                                        ' through customparams "postback". The authentication
                                        ' checks below can still turn it off before a comment is
                                        ' saved.
                                        Dim postback As Boolean = False
                                        If EkFunctions.DoesKeyExist(customparams, "postback") = True Then
                                            postback = CType(customparams("postback"), Boolean)
                                        End If
                                        ' Both halves differ only in RequiresAuthentication, so
                                        ' this holds for any UserId > 0. The form shows when no
                                        ' comment was posted, and the author comes from the user
                                        ' record: DisplayName if non-blank, otherwise first and
                                        ' last name, with EmailAddr1.
                                        If (((_Blog.RequiresAuthentication = True) And (UserId > 0)) Or ((_Blog.RequiresAuthentication = False) And (UserId > 0))) Then
                                            login = False
                                            If (postback = False) Then
                                                login = True
                                            End If
                                            user = EkUserRef.GetActiveUserbyID(UserId)
                                            If (EkFunctions.DoesKeyExist(user, "DisplayName")) AndAlso (user.Item("DisplayName").ToString.Trim.Length > 0) Then
                                                sName = user.Item("DisplayName")
                                            Else
                                                sName = user.Item("FirstName") + " " + user.Item("LastName")
                                            End If
                                            sEmail = user.Item("EmailAddr1")
                                        ElseIf ((_Blog.RequiresAuthentication = True) And (UserId = 0) And _
                                            (RequestInformationRef.RedirectFromLoginKeyName <> "") And (RequestInformationRef.RedirectToLoginURL <> "")) Then
                                            ' When the blog requires login, the visitor is
                                            ' anonymous and login redirects are configured, the
                                            ' form is offered. A submission is discarded and
                                            ' replaced by a "<!-- redirect -->" marker in the
                                            ' output.
                                            login = True
                                            If (postback = True) Then
                                                postback = False
                                                login = False
                                                sb.Append("<!-- redirect -->")
                                            End If
                                        ElseIf (True = _Blog.RequiresAuthentication) Then
                                            ' When login is required but no redirect is
                                            ' configured, anonymous visitors get neither the form
                                            ' nor a saved comment.
                                            login = False
                                            postback = False
                                        Else
                                            ' On a blog that does not require login, anonymous
                                            ' visitors get the form, and their submissions are
                                            ' saved with the name and email they typed.
                                            login = True
                                        End If
                                        Dim comment As BlogComment
                                        ' Reached only when a submission survived the checks
                                        ' above. The comment is built from customparams and this
                                        ' post.
                                        If (True = postback) Then
                                            comment = New BlogComment
                                            Dim uri As String = customparams.Item("url")
                                            If (uri.ToLower = "http://") Then
                                                uri = ""
                                            Else
                                                uri = EkFunctions.FixExternalHyperlink(uri)
                                            End If

                                            ' The comment takes the post's title and is attached
                                            ' to DisplayPost, the post shown in single-post mode.
                                            comment.Title = Posts(i).Title
                                            comment.Message = customparams.Item("message")
                                            comment.PostID = DisplayPost
                                            ' A name and email from the logged-in user's record
                                            ' win over anything typed into the form.
                                            If sName.Length > 0 Then
                                                comment.DisplayName = sName
                                            Else
                                                comment.DisplayName = customparams.Item("displayname")
                                            End If
                                            If sEmail.Length > 0 Then
                                                comment.Email = sEmail
                                            Else
                                                comment.Email = customparams.Item("email")
                                            End If
                                            comment.URI = uri
                                            ' Stored in UTC, matching the UTC-to-client conversion
                                            ' used when comments are displayed.
                                            comment.DateCreated = Date.UtcNow
                                            comment.UserID = UserId
                                            AddCommentForPost(comment, False)
                                        End If
                                        ' The form and the thank-you message exclude each other:
                                        ' the form needs login True with no submission, and the
                                        ' thank-you needs a saved submission.
                                        If (True = login And False = postback) Then
                                            sb.Append("<a name=""PostComments""></a><div class=""ekleavecomment"">" & Environment.NewLine)
                                            sb.Append("<span class=""ekcommentheader"">").Append(EkMsgRef.GetMessage("lbl leave comment")).Append("</span>" & Environment.NewLine)
                                            If Not loggedIn Then
                                                ' Visible name and email inputs for anonymous
                                                ' visitors. Each is prefilled, and disabled, when a
                                                ' value was already taken from a user record.
                                                sb.Append("<div class=""ekcommentdata"">" & "<span class=""ekcommentlabel"">").Append(EkMsgRef.GetMessage("generic name")).Append(" <font color=""red"">*</font></span><br /><input type=""text"" size=""45"" id=""ekcommentname" & scUniqueID & """ name=""ekcommentname" & scUniqueID & """ value=""" + sName + """ " + IIf(sName.Length > 0, " disabled ", "") + "/></div>" & Environment.NewLine)
                                                sb.Append("<div class=""ekcommentdata"">" & "<span class=""ekcommentlabel"">").Append(EkMsgRef.GetMessage("generic email")).Append(" <font color=""red"">*</font></span><br /><input type=""text"" size=""45"" id=""ekcommentemail" & scUniqueID & """ name=""ekcommentemail" & scUniqueID & """ value=""" + sEmail + """ " + IIf(sEmail.Length > 0, " disabled ", "") + "/></div>" & Environment.NewLine)
                                            Else
                                                ' Logged-in users get hidden fields holding their
                                                ' user ID and "@", so the posted form still carries
                                                ' name and email values.
                                                sb.Append("<input type=""hidden"" id=""ekcommentname" & scUniqueID & """ name=""ekcommentname" & scUniqueID & """ value=""" + LoggedInUserId.ToString + """ />" + Environment.NewLine)
                                                sb.Append("<input type=""hidden"" id=""ekcommentemail" & scUniqueID & """ name=""ekcommentemail" & scUniqueID & """ value=""@"" />" + Environment.NewLine)
                                            End If

                                            sb.Append("<div class=""ekcommentdata"">" & "<span class=""ekcommentlabel"">").Append(EkMsgRef.GetMessage("lbl homepage")).Append("</span><br /><input type=""text"" size=""45"" id=""ekcommenturi" & scUniqueID & """ name=""ekcommenturi" & scUniqueID & """ value=""http://""/></div>" & Environment.NewLine)
                                            sb.Append("<div class=""ekcommenttext"">" & "<span class=""ekcommentlabel"">").Append(EkMsgRef.GetMessage("comment text")).Append("</span><br/><textarea id=""ekcommenttext" & scUniqueID & """ name=""ekcommenttext" & scUniqueID & """ rows=""7"" cols=""50""></textarea>" & _
                                                "<br/><input type=""submit"" value=""").Append(EkMsgRef.GetMessage("lbl btn post comment")).Append(""" onclick=""return ekcommentvalidate('" & scUniqueID & "');"" class=""ekcommentbutton"" /></div>" & Environment.NewLine)
                                            sb.Append("</div>" & Environment.NewLine)
                                            ' The hidden post-id, postback flag and encoded-text
                                            ' fields are suffixed with scUniqueID, so several blog
                                            ' controls on one page keep separate values. The flag
                                            ' starts at 0, and ekcommentvalidate sets it to 1.
                                            sb.Append("<input type=""hidden"" id=""ekcommentpostid" & scUniqueID & """ name=""ekcommentpostid" & scUniqueID & """ value=""" + DisplayPost.ToString + """ />" & Environment.NewLine)
                                            sb.Append("<input type=""hidden"" id=""ekcommentpostback" & scUniqueID & """ name=""ekcommentpostback" & scUniqueID & """ value=""0"" />" + Environment.NewLine)
                                            sb.Append("<input type=""hidden"" id=""ekcommenttext_hidden" & scUniqueID & """ name=""ekcommenttext_hidden" & scUniqueID & """ value="""" />" + Environment.NewLine)

                                        ElseIf (True = postback) Then
                                            ' After a saved comment, a thank-you is shown. The
                                            ' script reloads the page, then focuses and hides a
                                            ' dummy input inside a try block.
                                            sb.Append("<a name=""PostComments""></a><br/><div class=""ekhasleftcomment"">").Append(EkMsgRef.GetMessage("lbl comment thank you")).Append("" + Environment.NewLine)
                                            sb.Append("<input type=""text"" id=""ek_commentget" & scUniqueID & """ name=""ek_commentget" & scUniqueID & """ value="""" size=""0"" />" + Environment.NewLine)
                                            sb.Append("<script language=""javascript"" type=""text/javascript"">" & Environment.NewLine)
                                            sb.Append("    location.href=location.href;" & Environment.NewLine)
                                            sb.Append("    if (document.getElementById('ek_commentget" & scUniqueID & "')){" & Environment.NewLine)
                                            sb.Append("    try{" & Environment.NewLine)
                                            sb.Append("    document.getElementById('ek_commentget" & scUniqueID & "').focus();" & Environment.NewLine)
                                            sb.Append("    document.getElementById('ek_commentget" & scUniqueID & "').style.visibility = 'hidden';" & Environment.NewLine)
                                            sb.Append("    }" & Environment.NewLine)
                                            sb.Append("catch(e){}" & Environment.NewLine)
                                            sb.Append("    }" & Environment.NewLine)
                                            sb.Append("</script>" & Environment.NewLine)

                                            sb.Append("</div>" & Environment.NewLine)
                                        End If

                                    End If


                                    ' Drops the reference to the user record looked up for the
                                    ' comment author.
                                    user = Nothing

                                Else
                                    ' Comments disabled: only the footer div needs closing.
                                    sb.Append("</div>")
                                End If
                                ' Closes this post's entry div. Every rendered post, in either
                                ' mode, ends here.
                                sb.Append("</div>")
                            Catch ex As Exception
                                'Do Nothing
                            End Try
                        Else
                            ' Empties this slot in the shared array, marking the post as not
                            ' rendered for the cleanup below.
                            Posts(i) = Nothing
                        End If
                    Next

                End If

                ' Closes the outer blogEntries div. It is written even when the blog has no
                ' content.
                sb.Append("</div>") 'end blogEntries

                ' ********** reset "content" for blog to only those that are
                '             actually returned. When getting all the blog posts for
                '             blog, some may not be returned due to settings and logic
                '             in this method.
                If False = (_Blog Is Nothing) Then
                    ' Leaves _Blog.Content holding only the rendered posts, in their original
                    ' order. From 5 posts with MaxNumber 2, two remain. An empty result becomes a
                    ' zero-length array, not Nothing. A post whose rendering threw an exception
                    ' was not cleared, so it stays.
                    If Not _Blog.Content Is Nothing Then
                        Dim retList As New ArrayList
                        For Each big As BlogPostData In _Blog.Content
                            If False = (big Is Nothing) Then
                                retList.Add(big)
                            End If
                        Next
                        If retList.Count > 0 Then
                            _Blog.Content = CType(retList.ToArray(GetType(BlogPostData)), BlogPostData())
                        Else
                            _Blog.Content = CType(Array.CreateInstance(GetType(BlogPostData), 0), BlogPostData())
                        End If
                    End If
                End If
                ' **********
            End If
        Catch ex As Exception
            ' Any error outside the per-post handler, such as building the Add link or loading
            ' configs, is passed to EkException.ThrowException. If that call returns, the markup
            ' built so far is returned.
            EkException.ThrowException(ex)
        End Try
        Return (sb.ToString)
    End Function
#End Region

#Region "Blog Comments"

#End Region
End Class
