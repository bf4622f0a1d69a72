Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content

Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider

#Region "Blog Database Functions"

#Region "Blog"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Generic Function for everything blog
    ''' </summary>
    ''' <remarks>
    '''     Rethrow exceptions error
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetBlogString(ByVal BlogID As Long, ByVal scUniqueID As String, ByVal MaxNumber As Integer, ByVal ShowDate As DateTime, ByVal ShowRSS As Boolean, ByVal ShowMode As String, ByVal ArchiveMode As Common.EkEnumeration.BlogArchiveMode, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As Hashtable, ByVal LangID As Integer, ByVal header As System.Web.UI.HtmlControls.HtmlHead, ByVal BlogDateRange As Common.EkEnumeration.BlogStartDateRange) As String
        ' Builds the whole blog control as one HTML string. It loads BlogData through LoadBlog and
        ' works out a permissions table. It renders the sidebar pieces into locals, then the body
        ' for the current ShowMode, and finally wraps body and sidebar together unless
        ' "blogentries" asks for entries only. CustomParams is read for options and also written
        ' to: BlogData, contenthtml, ClientScriptBlock, urlpath and temporary Add/Edit/Delete keys
        ' are placed in it for the helpers and the caller.
        Dim fReturnValue As String = ""
        Dim bRet As BlogData = Nothing
        Dim myContent As Jallavik.Cms.Content.EkContent
        Dim bWatch As Boolean = False
        Dim permissions As New Hashtable()
        ' Default number of recent posts, used for LoadBlog and the recent-posts sidebar when
        ' CustomParams has no "recentposts" entry.
        Dim recentposts As Integer = 5
        Dim multientry As Boolean = False
        Dim bShowHeader As Boolean = False
        Dim blogpostid As Long = 0
        Dim blogcal As String = ""
        Dim bloglistings As String = ""
        Dim blogcat As String = ""
        Dim blogarch As String = ""
        Dim blogrecent As String = ""
        ' When True, only the ShowMode body is produced: the style comment, the outer blog divs
        ' and the whole sidebar are skipped.
        Dim bDisplayAllEntries As Boolean = False
        ' Captured before any language switch, so the sidebar code and the Finally block can
        ' always set RequestInformationRef.ContentLanguage back to the language the request
        ' started with.
        Dim currentLangID As Integer = RequestInformationRef.ContentLanguage
        ' Passed to LoadBlog as its length argument. It stays -3 unless MaxNumber is positive:
        ' MaxNumber 0 gives -3, and MaxNumber 10 gives 10.
        Dim maxNumberOfCharacters As Integer = -3
        ' Get Custom query string variables 
        Dim customQueryString As String = Me.GetCustomValue("ExternalQuerystringValues", "", CustomParams)
        Dim categoryString As String = Me.GetCustomValue("category", "", CustomParams)

        ' Any failure below is handed to EkException.ThrowException. The Finally block restores
        ' the request language in every case, so a language switch made here cannot outlive the
        ' call.
        Try
            myContent = Me.EkContentRef
            ' A single-post request may arrive without a blog id. The folder holding the post is
            ' then used as the blog. For example, postid 812 stored in folder 40 makes BlogID 40
            ' for the rest of the method.
            If (BlogID = 0) And (ShowMode.ToLower = "post") Then
                ' Convert.ToInt64 turns a missing "postid" (Nothing) into 0.
                blogpostid = Convert.ToInt64(CustomParams.Item("postid"))
                BlogID = myContent.GetFolderIDForContent(blogpostid)
            End If
            If EkFunctions.DoesKeyExist(CustomParams, "ShowHeader") Then
                ' The value must read as a Boolean string such as "True" or "False". Any other
                ' text raises a cast error, which reaches the outer Catch.
                bShowHeader = CType(CustomParams.Item("ShowHeader").ToString, Boolean)
            End If

            If MaxNumber > 0 Then
                maxNumberOfCharacters = MaxNumber
            End If
            ' A non-empty "category" entry overrides the value read through GetCustomValue. In VB
            ' a Nothing entry compares equal to "", so it is ignored here.
            If (CustomParams.ContainsKey("category") AndAlso CustomParams.Item("category") <> "") Then
                categoryString = CustomParams.Item("category")
            End If
            If CustomParams.ContainsKey("postid") Then
                blogpostid = Convert.ToInt64(CustomParams.Item("postid"))
            End If
            If CustomParams.ContainsKey("recentposts") Then
                ' Overrides the default of 5 recent posts. Text that does not convert to an
                ' Integer raises a cast error, which reaches the outer Catch.
                recentposts = CType(CustomParams.Item("recentposts"), Integer)
            End If

            'Lets load specific langauge if multi-lang
            If LangID <> 0 Then
                bRet = LoadBlog(BlogID, ShowDate.ToString, maxNumberOfCharacters, LangID, BlogDateRange, blogpostid, recentposts, categoryString)
            Else
                bRet = LoadBlog(BlogID, ShowDate.ToString, maxNumberOfCharacters, ContentLanguage, BlogDateRange, blogpostid, recentposts, categoryString)
            End If

            ' When LoadBlog returns Nothing, no markup is built and the method returns an empty
            ' string.
            If Not bRet Is Nothing Then
                ' The loaded BlogData is shared with later helpers through CustomParams. A value
                ' the caller put there already is kept, because Hashtable.Add would throw on a
                ' duplicate key.
                If Not CustomParams.ContainsKey("BlogData") Then
                    CustomParams.Add("BlogData", bRet)
                End If

                If (CustomParams.ContainsKey("blogentries")) Then
                    bDisplayAllEntries = CType(CustomParams.Item("blogentries"), Boolean)
                End If

                ' Permission cases. A logged-in user gets the folder permissions, with ReadOnly
                ' forced True when the blog is not private. An anonymous user on a private blog
                ' keeps an empty table (Count 0). An anonymous user on a public blog gets a single
                ' ReadOnly entry (Count 1). The later checks "Count = 1 or ReadOnly = True"
                ' therefore hide entries, RSS and subscribe links only in the anonymous-private
                ' case, or when a logged-in user's ReadOnly value comes back False.
                If (Me.UserId > 0) Then
                    Dim site As New Jallavik.Cms.Site.EkSite(Me.RequestInformationRef)
                    permissions = site.GetPermissions(BlogID, 0, "folder")
                    If Not bRet.PrivateContent Then
                        ' Remove comes before Add because Hashtable.Add throws if GetPermissions
                        ' already returned a ReadOnly key.
                        permissions.Remove("ReadOnly")
                        permissions.Add("ReadOnly", True)
                    End If
                ElseIf (Me.UserId < 1) And bRet.PrivateContent Then
                    ' Do nothing
                ElseIf (Me.UserId < 1) And (Not bRet.PrivateContent) Then
                    ' Add permission: readonly=true
                    permissions.Add("ReadOnly", True)
                End If

                If Not bDisplayAllEntries Then
                    ' Emits the blog's stylesheet path, combined with SitePath, inside an HTML
                    ' comment between "style-" and "-style" markers, ahead of the markup.
                    fReturnValue &= "<!-- style-" & SitePath & bRet.StyleSheet & "-style -->"
                    fReturnValue &= "<div class=""blog"" id=""ekBlog_" & scUniqueID & """>" & Environment.NewLine
                    fReturnValue &= "<div id=""" & scUniqueID & "_beEntries"">" & Environment.NewLine

                    ' The request language is switched to LangID while the sidebar parts are
                    ' prepared. The calendar and archive below are built with the original
                    ' language restored, and the switch is undone again once the sidebar is ready.
                    If LangID <> 0 Then
                        RequestInformationRef.ContentLanguage = LangID
                    End If

                    ' In add/edit mode the sidebar locals stay empty and are never rendered.
                    If ShowMode.ToLower = "addedit" Then
                        ' do not need calendar, etc for add blog entry mode
                    Else
                        ' Reset current language
                        If LangID <> 0 Then
                            RequestInformationRef.ContentLanguage = currentLangID
                            ' The calendar always opens on the current UTC month and year,
                            ' whatever ShowDate is. ShowDate is passed separately.
                            blogcal = GetBlogCalendar(bRet, BlogID, urlpath, ShowDate, DateTime.UtcNow.Month, DateTime.UtcNow.Year, CustomParams)
                            blogarch = GetBlogArchiveString(bRet, ArchiveMode, urlpath, MaxNumber, CustomParams)
                            RequestInformationRef.ContentLanguage = LangID
                        Else
                            blogcal = GetBlogCalendar(bRet, BlogID, urlpath, ShowDate, DateTime.UtcNow.Month, DateTime.UtcNow.Year, CustomParams)
                            blogarch = GetBlogArchiveString(bRet, ArchiveMode, urlpath, MaxNumber, CustomParams)
                        End If
                        ' The blog roll, categories and recent posts are built in whichever
                        ' language is active at this point (LangID when given), unlike the
                        ' calendar and archive.
                        bloglistings = GetBlogRoll(bRet.BlogRoll, BlogID, CustomParams)
                        blogcat = GetBlogCategories(bRet, BlogID, urlpath, CustomParams)
                        blogrecent = GetBlogRecentPosts(bRet, BlogID, recentposts, CustomParams)
                    End If
                    ' Puts the starting language back before the ShowMode body is rendered.
                    ' Branches below that need LangID set it again themselves.
                    If currentLangID <> RequestInformationRef.ContentLanguage Then
                        RequestInformationRef.ContentLanguage = currentLangID
                    End If

                End If

                ' ShowMode is compared in lower case, so "Post" and "POST" select the same branch.
                ' Any value not listed falls to Case Else, which lists the entries.
                Select Case ShowMode.ToLower
                    Case "delblogpost"
                        Dim qf_retstr As String = ""
                        Dim success As Boolean = False
                        Dim myCol As New Collection
                        Try
                            blogpostid = Convert.ToInt64(CustomParams.Item("postid"))
                            If LangID <> 0 Then
                                myCol.Add(LangID, "LangID")
                            End If
                            ' SubmitForDeletev2_0 is called only when the permissions table holds
                            ' a Delete entry equal to True. Without one, no deletion is attempted
                            ' and success is set to True.
                            If permissions.ContainsKey("Delete") AndAlso permissions.Item("Delete") = True Then
                                success = Me.EkContentRef.SubmitForDeletev2_0(blogpostid, BlogID)
                            Else
                                success = True
                            End If

                        Catch ex As Exception
                            ' Only an exception whose message is exactly "com: no content block
                            ' id" sets success to False. Every other exception is swallowed here
                            ' and sets success to True, so deletion errors never reach the outer
                            ' Catch.
                            If ex.Message = "com: no content block id" Then
                                success = False
                            Else
                                success = True
                            End If
                        Finally
                            myCol = Nothing

                        End Try
                        ' Query string that leads back to the blog view. GetCustomValue is given
                        ' "blogid" as the fallback name. With BlogID 42 and customQueryString
                        ' "&x=1" this gives "?blogid=42&x=1" when no dynamicparameter is set.
                        qf_retstr = "?" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & customQueryString

                        fReturnValue &= "<tr>" & Environment.NewLine
                        fReturnValue &= "   <td class=""postformheader"" width=""20%"">&nbsp;</td>" & Environment.NewLine
                        fReturnValue &= "   <td class=""post"" width=""80%"">"
                        If Not success Then
                            fReturnValue &= "<div class=""ek_subaddtop"">" & Me.EkMsgRef.GetMessage("lbl post has been deleted") & ".</div><br/>"
                            fReturnValue &= "<div class=""ek_subaddlink""><a href=""" & EncodeUrlAttribute(urlpath & qf_retstr) & """>" & Me.EkMsgRef.GetMessage("lbl return to blog") & "</a></div>"
                        Else
                            fReturnValue &= "<div class=""ek_subaddtop"">" & Me.EkMsgRef.GetMessage("lbl err deleting post") & "</div><br/>"
                            fReturnValue &= "<div class=""ek_subaddlink""><a href=""" & EncodeUrlAttribute(urlpath & qf_retstr) & """>" & Me.EkMsgRef.GetMessage("lbl return to blog") & "</a></div>"
                        End If
                        fReturnValue &= "<script type=""text/javascript"" language=""Javascript"">" & Environment.NewLine
                        ' The URL sits inside a single-quoted JavaScript string, which is itself
                        ' inside the double-quoted string handed to setTimeout. It is therefore
                        ' escaped twice, and the page redirects after 5000 ms.
                        fReturnValue &= "   setTimeout(""location.href='" & EncodeNestedScriptString(urlpath & qf_retstr) & "'"",5000); " & Environment.NewLine
                        fReturnValue &= "</script>" & Environment.NewLine
                        fReturnValue &= "</td>" & Environment.NewLine
                        fReturnValue &= "</tr>" & Environment.NewLine
                    Case "addedit"
                        Dim contentTitle As String = ""
                        Dim addMode As Boolean = False
                        Dim blogposttags As String = ""
                        Dim pingback As Boolean = False
                        Dim trackback As String = ""
                        Dim categoriesArray() As String = New String() {}

                        ' A missing postid gives 0, which later selects add mode. A positive id
                        ' selects edit mode.
                        blogpostid = Convert.ToInt64(CustomParams.Item("postid"))
                        fReturnValue &= "<div class=""blogEntries"">"
                        fReturnValue &= GetBlogHeader(bRet) & Environment.NewLine

                        If (Me.UserId > 0) Then
                            ' On the first visit to an existing post (no postback),
                            ' GetBlogEntryValues fills CustomParams with the post's fields, and
                            ' the title is taken from the "title" key. On a postback the title is
                            ' not reloaded here.
                            If ((blogpostid > 0) And (CustomParams.Item("postback") = False)) Then
                                'In edit mode
                                GetBlogEntryValues(bRet, blogpostid, CustomParams)
                                If CustomParams.ContainsKey("title") Then
                                    contentTitle = CType(CustomParams.Item("title"), String)
                                End If
                                fReturnValue &= "<div class=""entry""><h3 class=""entryTitle"">" & Me.EkMsgRef.GetMessage("lbl edit post") & "</h3>" & Environment.NewLine
                            ElseIf (blogpostid > 0) Then
                                'In edit mode
                                fReturnValue &= "<div class=""entry""><h3 class=""entryTitle"">" & Me.EkMsgRef.GetMessage("lbl edit post") & "</h3>" & Environment.NewLine
                            Else
                                'In add mode
                                fReturnValue &= "<div class=""entry""><h3 class=""entryTitle"">" & Me.EkMsgRef.GetMessage("btn add blogpost") & "</h3>" & Environment.NewLine
                                addMode = True
                            End If

                            ' The editor is shown only when the table has more than a ReadOnly
                            ' entry and the user holds Add (for a new post) or Edit (for an
                            ' existing one). Anonymous users never pass this, because their table
                            ' has at most one entry.
                            If ((permissions.Count > 1) AndAlso ((addMode And permissions.Item("Add") = True) Or (Not addMode And permissions.Item("Edit") = True))) Then
                                fReturnValue &= "<div class=""entryBody"">"
                                ' A postback carries the submitted form. Its values are turned
                                ' into a content Collection, saved and published, and a
                                ' confirmation is shown. Without a postback, the edit form is
                                ' rendered.
                                If CustomParams.Item("postback") = True Then
                                    Dim contents As New Collection
                                    Dim bp As New BlogPostData
                                    Dim strNewHtml As String = ""
                                    Dim strSearchText As String = ""
                                    Dim htmlTeaser As String = ""

                                    htmlTeaser = ""
                                    strNewHtml = CustomParams.Item("contenthtml")
                                    strSearchText = strNewHtml
                                    Dim contentApi As New ContentAPI()
                                    ' The blank BlogPostData is used only for its metadata field
                                    ' ids (tags, category, trackback, pingback), which become the
                                    ' first slot of each metadata array below.
                                    bp = contentApi.GetBlankBlogPostData()
                                    contents.Add(1, "ContentType")
                                    contents.Add(strNewHtml, "ContentHtml")
                                    contents.Add("", "Comment")
                                    contents.Add(blogpostid, "ContentID")
                                    ' Language of the saved post. With LangID 0 the current
                                    ' ContentLanguage is used. When editing an existing post with
                                    ' a LangID, the request is switched to LangID and that
                                    ' language is saved. A new post with a LangID is saved in
                                    ' DefaultContentLanguage instead.
                                    If LangID = 0 Then
                                        contents.Add(ContentLanguage, "ContentLanguage")
                                    Else
                                        If (blogpostid > 0) AndAlso (LangID <> 0) Then
                                            RequestInformationRef.ContentLanguage = LangID
                                            contents.Add(LangID, "ContentLanguage")
                                            contents.Add(LangID, "LanguageID")
                                        Else
                                            contents.Add(RequestInformationRef.DefaultContentLanguage, "ContentLanguage")
                                            contents.Add(RequestInformationRef.DefaultContentLanguage, "LanguageID")
                                        End If
                                    End If

                                    contents.Add(htmlTeaser, "ContentTeaser")
                                    contents.Add(BlogID, "FolderID")
                                    ' The submitted HTML is stored both as ContentHtml and,
                                    ' unchanged, as SearchText. The teaser is always empty.
                                    contents.Add(strSearchText, "SearchText")
                                    contents.Add("", "GoLive")
                                    contents.Add("", "EndDate")
                                    contents.Add("", "EndDateAction")
                                    contents.Add(True, "LockedContentLink")
                                    contents.Add(CustomParams.Item("title"), "ContentTitle")
                                    contents.Add(True, "AddToQlink")
                                    contents.Add(True, "IsSearchable")

                                    ' CType of a missing key gives "" for the strings and False
                                    ' for pingback, so absent form fields save empty metadata.
                                    blogposttags = CType(CustomParams.Item("tags"), String)
                                    pingback = CType(CustomParams.Item("pingback"), Boolean)
                                    trackback = CType(CustomParams.Item("trackback"), String)

                                    'CONTENT_METADATA
                                    Dim contentmetadata As New Collection
                                    ' Each metadata entry is an array whose slots 1 to 3 hold the
                                    ' field id, the post id and the value. Slot 0 is left unset.
                                    Dim arr(3) As Object
                                    Dim myMetaData As String = ""

                                    arr(1) = bp.TagsID
                                    arr(2) = blogpostid
                                    arr(3) = blogposttags
                                    ' Entries are keyed "1" to "4" in the order tags, categories,
                                    ' trackback, pingback.
                                    contentmetadata.Add(arr, CStr(1))

                                    ' ReDim makes a new array. The Collection holds a reference to
                                    ' the previous array, so filling the same array again would
                                    ' overwrite the entry already added.
                                    ReDim arr(3)
                                    arr(1) = bp.CategoryID
                                    arr(2) = blogpostid
                                    ' A missing or zero "catlen" leaves the category value empty.
                                    If CustomParams.Item("catlen") > 0 Then
                                        myMetaData = ""
                                        ' The upper bound is inclusive, so catlen 3 checks
                                        ' category0 to category3. Keys that are missing or empty
                                        ' are skipped.
                                        For ii As Integer = 0 To CType(CustomParams.Item("catlen"), Integer)
                                            If EkFunctions.DoesKeyExist(CustomParams, "category" & ii.ToString) AndAlso CustomParams.Item("category" & ii.ToString()).ToString <> "" Then
                                                ' Semicolons inside a category name become "~@~@~",
                                                ' because ";" separates categories. Categories
                                                ' "News" and "A;B" produce "News;A~@~@~B;", and the
                                                ' trailing semicolon is then removed. The form below
                                                ' reverses the replacement for display.
                                                myMetaData &= Replace(CustomParams.Item("category" & ii.ToString()).ToString, ";", "~@~@~") & ";"
                                            End If
                                        Next
                                        If myMetaData.ToString.EndsWith(";") Then
                                            myMetaData = Left(myMetaData, Len(myMetaData) - 1)
                                        End If
                                        arr(3) = myMetaData
                                    Else
                                        arr(3) = ""
                                    End If
                                    contentmetadata.Add(arr, CStr(2))

                                    ReDim arr(3)
                                    arr(1) = bp.TrackBackURLID
                                    arr(2) = blogpostid
                                    arr(3) = trackback
                                    contentmetadata.Add(arr, CStr(3))

                                    ReDim arr(3)
                                    arr(1) = bp.PingBackID
                                    arr(2) = blogpostid
                                    ' Pingback is stored as 1 or 0 rather than as a Boolean.
                                    If pingback Then
                                        arr(3) = 1
                                    Else
                                        arr(3) = 0
                                    End If
                                    contentmetadata.Add(arr, CStr(4))

                                    ReDim arr(3)

                                    contents.Add(contentmetadata, "ContentMetadata")

                                    ' An existing post is opened for editing and then saved. A new
                                    ' post is added, and the id returned by AddNewContentv2_0
                                    ' replaces 0 in blogpostid, so the check-in and publish calls
                                    ' below act on the new post.
                                    If blogpostid > 0 Then
                                        myContent.GetContentForEditing(blogpostid)
                                        myContent.SaveContentv2_0(contents)
                                    Else
                                        blogpostid = myContent.AddNewContentv2_0(contents)
                                    End If

                                    ' Every save is checked in and then submitted for publication
                                    ' in the blog folder, both for a new post and for an edited
                                    ' one.
                                    myContent.CheckIn(blogpostid, "")
                                    myContent.SubmitForPublicationv2_0(blogpostid, BlogID, "")
                                    ' Taxonomy ids from the form are attached to the post only
                                    ' when the caller supplied "BlogPostTaxonomyIds". The string
                                    ' is passed to AddTaxonomyItem as it stands.
                                    If (CustomParams.ContainsKey("BlogPostTaxonomyIds")) Then
                                        Dim taxonomyRequest As TaxonomyContentRequest = New TaxonomyContentRequest()
                                        taxonomyRequest.ContentId = blogpostid
                                        taxonomyRequest.TaxonomyList = CType(CustomParams.Item("BlogPostTaxonomyIds"), String)
                                        myContent.AddTaxonomyItem(taxonomyRequest)
                                    End If
                                    ' After adding, the link and the 5-second redirect go back to
                                    ' the blog. After editing, both go to the edited post, whose
                                    ' id is given under the "postparameter" name.
                                    If addMode Then
                                        fReturnValue &= "<div class=""ek_addposttop"">" & Me.EkMsgRef.GetMessage("lbl post added") & ".</div><br/>"
                                        fReturnValue &= "<div class=""ek_addpostlink""><a href=""" & EncodeUrlAttribute(urlpath & "?" & (FixEncodedQueryStrings(customQueryString))) & """>" & Me.EkMsgRef.GetMessage("lbl click proceed") & "</a></div>"
                                        fReturnValue &= "<script type=""text/javascript"" language=""Javascript"">" & Environment.NewLine
                                        fReturnValue &= "   setTimeout(""location.href='" & EncodeNestedScriptString(urlpath & "?" & CustomParams.Item("dynamicparameter") & "=" & BlogID & customQueryString) & "'"",5000); " & Environment.NewLine
                                    Else
                                        fReturnValue &= "<div class=""ek_addposttop"">" & Me.EkMsgRef.GetMessage("lbl post added") & "</div><br/>"
                                        fReturnValue &= "<div class=""ek_addpostlink""><a href=""" & EncodeUrlAttribute(urlpath & "?" & CustomParams.Item("postparameter") & "=" & blogpostid.ToString() & customQueryString) & """>" & Me.EkMsgRef.GetMessage("lbl click proceed") & "</a></div>"
                                        fReturnValue &= "<script type=""text/javascript"" language=""Javascript"">" & Environment.NewLine
                                        fReturnValue &= "   setTimeout(""location.href='" & EncodeNestedScriptString(urlpath & "?" & CustomParams.Item("postparameter") & "=" & blogpostid.ToString & "&" & CustomParams.Item("dynamicparameter") & "=" & BlogID & customQueryString) & "'"",5000); " & Environment.NewLine
                                    End If

                                    fReturnValue &= "</script>" & Environment.NewLine
                                Else
                                    Dim postindex As Integer = -1
                                    ' FindPostID gives the index of the post in bRet.Content, or
                                    ' -1. With -1, for a new post or one not loaded, the tags,
                                    ' trackback, pingback and categories keep their empty
                                    ' defaults.
                                    postindex = FindPostID(blogpostid, bRet.Content)
                                    If postindex > -1 Then
                                        blogposttags = bRet.Content(postindex).Tags
                                        pingback = bRet.Content(postindex).Pingback
                                        trackback = bRet.Content(postindex).TrackBackURL
                                        If Not bRet.Content(postindex).Categories Is Nothing Then
                                            categoriesArray = bRet.Content(postindex).Categories
                                        End If

                                        ' The post's HTML replaces any "contenthtml" value already
                                        ' in CustomParams. It is removed first because
                                        ' Hashtable.Add rejects duplicate keys.
                                        If CustomParams.ContainsKey("contenthtml") Then
                                            CustomParams.Remove("contenthtml")
                                        End If
                                        CustomParams.Add("contenthtml", bRet.Content(postindex).Html)
                                    End If
                                    Dim blogTaxonomies As TaxonomyBaseData()

                                    ' The taxonomy section appears only if the blog folder has
                                    ' taxonomies. Assigned categories are read only for an
                                    ' existing post, so a new post shows none selected.
                                    blogTaxonomies = myContent.GetAllFolderTaxonomy(bRet.Id)
                                    Dim blogPostTaxonomies As TaxonomyBaseData() = Nothing
                                    If blogpostid > 0 Then
                                        blogPostTaxonomies = myContent.ReadAllAssignedCategory(blogpostid, CType(0, Common.EkEnumeration.TaxonomyType))
                                    End If
                                    ' The title, tags and trackback are HTML-encoded before being
                                    ' written into attribute and textarea values.
                                    fReturnValue &= "<br /><div>" & Me.EkMsgRef.GetMessage("generic title label") & " <input type=""text"" id=""ekposttitle_" & scUniqueID & """ name=""ekposttitle_" & scUniqueID & """ size=""50"" maxlength=""200"" value=""" & Common.EkFunctions.HtmlEncode(contentTitle) & """ /></div>" & Environment.NewLine
                                    fReturnValue &= vbTab & vbTab & vbTab & "<br />"

                                    fReturnValue &= "<!-- editor -->" & Environment.NewLine
                                    fReturnValue &= vbTab & vbTab & vbTab & "<br /><div class=""BlogControlTagsArea"">"
                                    fReturnValue &= vbTab & vbTab & vbTab & Me.EkMsgRef.GetMessage("lbl tags") & " (" & Me.EkMsgRef.GetMessage("lbl enter multiple tags") & ")" & Environment.NewLine
                                    fReturnValue &= vbTab & vbTab & vbTab & "<br />"
                                    fReturnValue &= vbTab & vbTab & vbTab & "<textarea cols=""58"" rows=""5"" id=""blogposttags_" & scUniqueID & """ name=""blogposttags_" & scUniqueID & """>" & Common.EkFunctions.HtmlEncode(blogposttags) & "</textarea><input type=""hidden"" name=""blogposttagsid"" id=""blogposttagsid"" value="""" />" & Environment.NewLine
                                    fReturnValue &= " </div> " & Environment.NewLine
                                    fReturnValue &= vbTab & "<p>" & Me.EkMsgRef.GetMessage("lbl blog cat") & "<br />" & Environment.NewLine
                                    ' One checkbox is drawn for each non-empty blog category, and
                                    ' nothing is drawn when the blog has none.
                                    If (Not (bRet.Categories) Is Nothing) AndAlso (bRet.Categories.Length > 0) Then
                                        If (bRet.Categories.Length > 0) Then
                                            Dim ctrChecked As Boolean = False
                                            For ix As Integer = 0 To bRet.Categories.Length - 1
                                                ctrChecked = False
                                                If bRet.Categories(ix).ToString <> "" Then
                                                    For j As Integer = 0 To categoriesArray.Length - 1
                                                        ' A category is ticked when it matches one of the
                                                        ' post's categories after trimming and lower-casing
                                                        ' on both sides, so " News" and "news" match.
                                                        If Trim(bRet.Categories(ix).ToString.ToLower) = Trim(categoriesArray(j).ToLower) Then
                                                            ctrChecked = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    ' The box name carries the category's position ix
                                                    ' and the control's unique id. The "~@~@~" stored in
                                                    ' place of semicolons is turned back into ";" for
                                                    ' both the value and the label.
                                                    fReturnValue &= vbTab & vbTab & vbTab & vbTab & "<input type=""checkbox"" " & IIf(ctrChecked, " checked ", "") & " name=""blogcategories" & ix.ToString & "_" & scUniqueID & """ value=""" & Replace(bRet.Categories(ix).ToString, "~@~@~", ";") & """>&nbsp;" & Replace(bRet.Categories(ix).ToString, "~@~@~", ";") & "<br />" & Environment.NewLine
                                                End If
                                            Next
                                            ' The hidden field carries bRet.Categories.Length,
                                            ' counting empty categories that got no checkbox. This
                                            ' is the count the save branch reads as "catlen" when
                                            ' it loops over category0 up to that number.
                                            fReturnValue &= "<input type=""hidden"" name=""blogpostcatlen_" & scUniqueID & """ id=""blogpostcatlen_" & scUniqueID & """ value=""" & bRet.Categories.Length.ToString & """/>" & Environment.NewLine
                                        Else
                                            fReturnValue &= Me.EkMsgRef.GetMessage("lbl blog no cat") & ".<input type=""hidden"" name=""blogpostcatlen_" & scUniqueID & """ id=""blogpostcatlen_" & scUniqueID & """ value=""0""/>" & Environment.NewLine
                                        End If
                                    End If
                                    fReturnValue &= "<input type=""hidden"" name=""blogpostcatid"" id=""blogpostcatid"" value="""" />" & Environment.NewLine
                                    fReturnValue &= vbTab & vbTab & vbTab & "</p>" & Environment.NewLine
                                    'blogentry taxonomy
                                    If (Not blogTaxonomies Is Nothing) AndAlso (blogTaxonomies.Count > 0) Then

                                        Dim blogpostTaxonomyIds As String = ""
                                        ' Popup address for picking post taxonomies. It passes the
                                        ' blog id, the post id (0 for a new post) and the
                                        ' control's unique id.
                                        Dim taxonomyWebdavFileName As String = String.Format(ApplicationPath & "Blogs/postcategories.aspx?blogid={0}&postid={1}&uniqueId={2}", bRet.Id, blogpostid, scUniqueID)

                                        fReturnValue &= "<script type=""text/javascript"" language=""Javascript"">" & Environment.NewLine
                                        ' The function name ends with scUniqueID so several blog
                                        ' controls on one page keep separate handlers. When run,
                                        ' the handler opens the popup with the ids currently held
                                        ' in the hidden blogposttaxid field.
                                        fReturnValue &= "   function EditBlogPostTaxonomy" & scUniqueID & "(editBtn){window.open (""" & taxonomyWebdavFileName & "&SelTaxonomyId="" + $jallavik('#blogposttaxid_" & scUniqueID & "').val(), """",""menubar=0,resizable=0,width=600,height=450,status=0,toolbar=0"");} " & Environment.NewLine
                                        fReturnValue &= "</script>" & Environment.NewLine
                                        fReturnValue &= vbTab & "<p>" & Me.EkMsgRef.GetMessage("lbl blog post tax")
                                        fReturnValue &= " <a href=""#"" onclick=""EditBlogPostTaxonomy" & scUniqueID & "(this);return false;"" />" & Me.EkMsgRef.GetMessage("generic edit title") & "</a>"
                                        fReturnValue &= "<br /><div id=""ekblogtax" & scUniqueID & """>" & Environment.NewLine

                                        If Not blogPostTaxonomies Is Nothing AndAlso blogPostTaxonomies.Count > 0 Then
                                            fReturnValue &= "<ul>"
                                            For i2 As Integer = 0 To blogPostTaxonomies.Count - 1
                                                ' Builds the hidden comma list: ids 12 and 15 give
                                                ' "12" and then "12,15".
                                                blogpostTaxonomyIds &= IIf(blogpostTaxonomyIds = "", "", ",") & blogPostTaxonomies(i2).Id.ToString()
                                                ' Drops the first character of the taxonomy path and
                                                ' shows the backslashes as " > ". For example,
                                                ' "\Topics\Sports" is displayed as "Topics >
                                                ' Sports".
                                                fReturnValue &= "<li>" & blogPostTaxonomies(i2).Path.Remove(0, 1).Replace("\", " > ") & "</li>"
                                            Next
                                            fReturnValue &= "</ul>"
                                        Else
                                            fReturnValue &= Me.EkMsgRef.GetMessage("lbl nocatselected")
                                        End If
                                        ' The hidden field starts out holding the post's current
                                        ' taxonomy ids. The popup handler sends this value as
                                        ' SelTaxonomyId.
                                        fReturnValue &= "</div><input type=""hidden"" name=""blogposttaxid_" & scUniqueID & """ id=""blogposttaxid_" & scUniqueID & """ value=""" & blogpostTaxonomyIds & """/>" & Environment.NewLine
                                        fReturnValue &= vbTab & vbTab & vbTab & "</p>" & Environment.NewLine
                                    End If

                                    fReturnValue &= "<input type=""hidden"" name=""postupdate_notify"" id=""postupdate_notify"" value=""" & Common.EkFunctions.HtmlEncode("") & """/><input type=""hidden"" name=""blogposttrackbackid"" id=""blogposttrackbackid"" value="""" /><input type=""hidden"" id=""isblogpost"" name=""isblogpost"" value=""true""/><br/>" & Me.EkMsgRef.GetMessage("lbl trackback url") & "<br/>" & Environment.NewLine
                                    fReturnValue &= "<input type=""text"" name=""trackback_" & scUniqueID & """ id=""trackback_" & scUniqueID & """ size=""77"" value="""
                                    fReturnValue &= Common.EkFunctions.HtmlEncode(trackback) & """ />" & Environment.NewLine

                                    fReturnValue &= "<br /><br />" & Environment.NewLine

                                    fReturnValue &= "<input type=""checkbox"" id=""chkPingBack_" & scUniqueID & """ name=""chkPingBack_" & scUniqueID & """ " & Environment.NewLine
                                    ' The pingback box is pre-ticked from the loaded post, and it
                                    ' is unticked for a new post.
                                    If pingback Then
                                        fReturnValue &= " checked "
                                    End If
                                    fReturnValue &= " />" & Environment.NewLine

                                    fReturnValue &= "&nbsp;" & Me.EkMsgRef.GetMessage("lbl blog ae ping") & "<input type=""hidden"" name=""blogpostchkPingBackid_" & scUniqueID & """ id=""blogpostchkPingBackid_" & scUniqueID & """ value="""" />" & Environment.NewLine

                                    ' The browser submits the form only if the control-specific
                                    ' "_shandler" function returns a value other than false.
                                    fReturnValue &= "<br /><br /><input type=""submit"" value="" Publish "" onclick=""return " & scUniqueID & "_shandler();"" />" & Environment.NewLine
                                    ' Cancel goes back one page in the browser history without
                                    ' posting anything.
                                    fReturnValue &= "<input type=""button"" value="" " & Me.EkMsgRef.GetMessage("generic cancel") & " "" onclick=""history.go(-1);"" />" & Environment.NewLine
                                End If
                                ' Closes the entryBody div opened when the permission check
                                ' passed.
                                fReturnValue &= "</div>"


                                fReturnValue &= "</div>"
                            End If
                            fReturnValue &= "</div>"
                        End If
                    Case "post"
                        ' Single-post view. It sets multientry so the sidebar offers a
                        ' subscription to this post rather than to the whole blog.
                        blogpostid = Convert.ToInt64(CustomParams.Item("postid"))
                        multientry = True
                        ' The post is rendered only in the read-only cases described where the
                        ' permissions are built. The anonymous-private case renders nothing.
                        If (permissions.Count = 1) OrElse ((permissions.Count > 1) AndAlso (permissions.Item("ReadOnly") = True)) Then
                            ' Add, Edit and Delete are copied into CustomParams only for the
                            ' duration of the GetBlogEntries call, and removed right after it.
                            ' This keeps the shared table free of them, so the next Add call for
                            ' these keys cannot hit a duplicate.
                            If (EkFunctions.DoesKeyExist(permissions, "Add")) Then
                                CustomParams.Add("Add", permissions.Item("Add"))
                                CustomParams.Add("Edit", permissions.Item("Edit"))
                                CustomParams.Add("Delete", permissions.Item("Delete"))
                            End If
                            If LangID <> 0 Then
                                RequestInformationRef.ContentLanguage = LangID
                            End If
                            If Not EkFunctions.DoesKeyExist(CustomParams, "urlpath") Then
                                CustomParams.Add("urlpath", urlpath)
                            End If
                            ' A single post is rendered with the current UTC date and a length of
                            ' 0, and is selected by blogpostid. The list view in Case Else passes
                            ' ShowDate, MaxNumber and LangID instead.
                            fReturnValue &= GetBlogEntries(bRet, DateTime.UtcNow, 0, bShowHeader, blogpostid, scUniqueID, CustomParams) & Environment.NewLine
                            If (EkFunctions.DoesKeyExist(permissions, "Add")) Then
                                CustomParams.Remove("Add")
                                CustomParams.Remove("Edit")
                                CustomParams.Remove("Delete")
                            End If
                        End If
                    Case "notification"
                        ' Defaults to the blog itself: the same object-type value the postback
                        ' switch below treats as "blog", with the blog's own id. The "objecttype"
                        ' and "objectid" entries override both.
                        Dim netType As Common.EkEnumeration.CMSObjectTypes = CType(10, Common.EkEnumeration.CMSObjectTypes)
                        Dim netId As Long = BlogID
                        If EkFunctions.DoesKeyExist(CustomParams, "objecttype") Then
                            netType = CType(CustomParams.Item("objecttype"), Common.EkEnumeration.CMSObjectTypes)
                        End If
                        If EkFunctions.DoesKeyExist(CustomParams, "objectid") Then
                            netId = CType(CustomParams.Item("objectid"), Long)
                        End If
                        fReturnValue &= "<div class=""blogEntries"">"
                        fReturnValue &= GetBlogHeader(bRet) & Environment.NewLine
                        fReturnValue &= "<table class=""content"">" & Environment.NewLine
                        fReturnValue &= "<tr>" & Environment.NewLine
                        fReturnValue &= "   <td class=""header1"" colspan=""2"">" & Me.EkMsgRef.GetMessage("lbl sub unsub") & "</td>" & Environment.NewLine
                        fReturnValue &= "</tr>" & Environment.NewLine

                        If CustomParams.Item("postback") = True Then
                            Dim watchType As Common.EkEnumeration.NotificationType = CType(0, Common.EkEnumeration.NotificationType)
                            Dim sCID As String = ""
                            Dim qf_ext As String = ""

                            ' The chosen notification type is taken from "watch_type". A missing
                            ' value converts to the enum's zero value.
                            watchType = CType(CustomParams.Item("watch_type"), Common.EkEnumeration.NotificationType)
                            Select Case netType
                                Case CType(10, Common.EkEnumeration.CMSObjectTypes)
                                    sCID = "blog"
                                    qf_ext = "?" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & customQueryString
                                Case CType(11, Common.EkEnumeration.CMSObjectTypes)
                                    sCID = "post"
                                    qf_ext = "?" & CustomParams.Item("postparameter") & "=" & netId.ToString() & "&" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID & customQueryString
                            End Select

                            ' AddWatch is called for both subscribing and unsubscribing. The
                            ' message that follows depends only on whether watchType equals 4.
                            myContent.AddWatch(netId, netType, Me.UserId, 0, watchType)

                            fReturnValue &= "<tr>" & Environment.NewLine
                            fReturnValue &= "   <td class=""postformheader"" width=""20%"">&nbsp;</td>" & Environment.NewLine
                            fReturnValue &= "   <td class=""post"" width=""80%"">"

                            If (watchType = CType(4, Common.EkEnumeration.NotificationType)) Then
                                fReturnValue &= "<div class=""ek_subaddtop"">" & Me.EkMsgRef.GetMessage("lbl you have been unsubscribed to this") & " " & sCID & ".</div><br/>"
                                fReturnValue &= "<div class=""ek_subaddlink""><a href=""" & EncodeUrlAttribute(urlpath & qf_ext) & """>" & Me.EkMsgRef.GetMessage("lbl click proceed") & "</a></div>"
                            Else
                                fReturnValue &= "<div class=""ek_subaddtop"">" & Me.EkMsgRef.GetMessage("msg a subscription for this") & " " & sCID & " " & Me.EkMsgRef.GetMessage("msg has been added") & "</div><br/>"
                                fReturnValue &= "<div class=""ek_subaddlink""><a href=""" & EncodeUrlAttribute(urlpath & qf_ext) & """>" & Me.EkMsgRef.GetMessage("lbl click proceed") & "</a></div>"
                            End If
                            If Not (CustomParams Is Nothing) Then
                                ' The redirect script is handed to the caller through the
                                ' "ClientScriptBlock" entry rather than written into the HTML. The
                                ' URL is HTML-decoded first, since it goes into script and not
                                ' into an attribute.
                                CustomParams.Add("ClientScriptBlock", "setTimeout(""location.href='" & EncodeNestedScriptString(Common.EkFunctions.HtmlDecode(urlpath & qf_ext)) & "'"",5000);")
                            End If

                            fReturnValue &= "</td>" & Environment.NewLine
                            fReturnValue &= "</tr>" & Environment.NewLine

                            fReturnValue &= "<tr>" & Environment.NewLine
                            ' The Proceed button's URL is escaped for the single-quoted script
                            ' string and then HTML-encoded for the onclick attribute.
                            fReturnValue &= "   <td class=""header1"" align=""middle"" colspan=""2""><input type=""button"" name=""ekproceed"" id=""ekproceed"" value=""" & Me.EkMsgRef.GetMessage("lbl proceed") & """ class=""pbutton"" onclick=""window.location.href='" & EncodeScriptAttribute(urlpath & qf_ext) & "'; return false;"" /></td>" & Environment.NewLine
                            fReturnValue &= "</tr>" & Environment.NewLine
                        Else
                            Dim netTypeString As String = ""
                            Dim netTitle As String = ""
                            ' Reads any existing watch for this object and user. Its presence
                            ' decides whether the form offers updating and unsubscribing or only
                            ' adding.
                            Dim netAlert As ObjectWatch = myContent.GetWatch(netId, netType, Me.UserId, -1)
                            bWatch = netAlert.DoesExist

                            fReturnValue &= "<tr>" & Environment.NewLine
                            Select Case netType
                                Case CType(10, Common.EkEnumeration.CMSObjectTypes)
                                    netTypeString = Me.EkMsgRef.GetMessage("lbl notificationtype all")
                                    fReturnValue &= "   <td class=""postformheader"" width=""20%"">Blog:</td>" & Environment.NewLine
                                    fReturnValue &= "   <td class=""post"" width=""80%"">" & bRet.Title & "</td>" & Environment.NewLine
                                Case CType(11, Common.EkEnumeration.CMSObjectTypes)
                                    ' With no loaded content, netTitle stays empty, and the row
                                    ' shows only the blog title followed by " : ".
                                    If bRet.Content Is Nothing Then
                                    Else
                                        If bRet.Content.Length > 0 Then
                                            For i As Integer = 0 To bRet.Content.Length - 1
                                                If bRet.Content(i).Id = netId Then
                                                    netTitle = bRet.Content(i).Title
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                    netTypeString = Me.EkMsgRef.GetMessage("lbl notificationtype allcomments")
                                    fReturnValue &= "   <td class=""postformheader"" width=""20%"">Post:</td>" & Environment.NewLine
                                    fReturnValue &= "   <td class=""post"" width=""80%"">" & bRet.Title & " : " & netTitle & "</td>" & Environment.NewLine
                            End Select

                            fReturnValue &= "</tr>" & Environment.NewLine

                            fReturnValue &= "<tr>" & Environment.NewLine
                            fReturnValue &= "   <td class=""postformheader"" width=""20%"">" & Me.EkMsgRef.GetMessage("lbl notification type") & ":</td>" & Environment.NewLine
                            fReturnValue &= "   <td class=""post"" width=""80%"">"

                            fReturnValue &= "<select id=""eknotificationtypes"" name=""eknotificationtypes"" class=""pbutton"">"
                            ' The list has a single option with value 0. It is marked selected
                            ' only when an existing watch's type equals zero.
                            If (bWatch) Then
                                fReturnValue &= "<option " & IIf(netAlert.WatchType = CType(0, Common.EkEnumeration.ActivityActionType), "selected ", "") & "value=""" & 0 & """>" & netTypeString & "</option>"
                            Else
                                fReturnValue &= "<option value=""" & 0 & """>" & netTypeString & "</option>"
                            End If
                            fReturnValue &= "</select>" & Environment.NewLine

                            fReturnValue &= "   </td>" & Environment.NewLine
                            fReturnValue &= "</tr>" & Environment.NewLine

                            If bWatch Then
                                fReturnValue &= "<tr>" & Environment.NewLine
                                fReturnValue &= "   <td class=""postformheader"" width=""20%"">" & Me.EkMsgRef.GetMessage("res_mem_unsub") & ":</td>" & Environment.NewLine
                                ' Ticking unsubscribe disables the notification select, so only
                                ' the unsubscribe choice is posted.
                                fReturnValue &= "   <td class=""post"" width=""80%""><input type=""checkbox"" id=""ekunsub"" name=""ekunsub"" onclick="" (document.getElementById('eknotificationtypes')).disabled = this.checked; return true;"" /></td>" & Environment.NewLine
                                fReturnValue &= "</tr>" & Environment.NewLine
                            End If

                            fReturnValue &= "<tr>" & Environment.NewLine
                            fReturnValue &= "   <td class=""postformheader"" width=""20%"">&nbsp;</td>" & Environment.NewLine
                            fReturnValue &= "   <td class=""post"" width=""80%""><input type=""submit"" name=""ekforumnotifications"" value="" " & IIf(bWatch, Me.EkMsgRef.GetMessage("update subscription title"), Me.EkMsgRef.GetMessage("btn add subscription")) & " "" class=""pbutton"" /></td>" & Environment.NewLine
                            fReturnValue &= "</tr>" & Environment.NewLine
                        End If
                        fReturnValue &= "</table>" & Environment.NewLine
                        fReturnValue &= "</div>"
                    Case Else
                        ' List view for every other ShowMode. It uses the same read-only condition
                        ' and the same temporary Add/Edit/Delete keys as the post view.
                        If (permissions.Count = 1) OrElse ((permissions.Count > 1) AndAlso (permissions.Item("ReadOnly") = True)) Then
                            If (EkFunctions.DoesKeyExist(permissions, "Add")) Then
                                CustomParams.Add("Add", permissions.Item("Add"))
                                CustomParams.Add("Edit", permissions.Item("Edit"))
                                CustomParams.Add("Delete", permissions.Item("Delete"))
                            End If
                            If Not EkFunctions.DoesKeyExist(CustomParams, "urlpath") Then
                                CustomParams.Add("urlpath", urlpath)
                            End If
                            ' return all entries
                            fReturnValue &= GetBlogEntries(bRet, ShowDate, MaxNumber, bShowHeader, 0, scUniqueID, CustomParams, LangID) & Environment.NewLine
                            If (EkFunctions.DoesKeyExist(permissions, "Add")) Then
                                CustomParams.Remove("Add")
                                CustomParams.Remove("Edit")
                                CustomParams.Remove("Delete")
                            End If
                        End If
                End Select
                ' Closes the "_beEntries" div. In add/edit mode the sidebar is skipped, and only
                ' the outer blog div is closed.
                If Not bDisplayAllEntries Then
                    fReturnValue &= "</div>" & Environment.NewLine
                    If ShowMode.ToLower = "addedit" Then
                        ' do not need these for add blog entry mode
                    Else
                        fReturnValue &= "<div class=""blogSidebar"">" & Environment.NewLine

                        ' The RSS link needs ShowRSS and the same read-only permission condition
                        ' used for showing entries.
                        If ShowRSS AndAlso ((permissions.Count = 1) OrElse ((permissions.Count > 1) AndAlso (permissions.Item("ReadOnly") = True))) Then
                            fReturnValue &= "<div id=""" & scUniqueID & "_brRSS"">" & Environment.NewLine
                            fReturnValue &= GetBlogRSS(BlogID, header, CustomParams) & Environment.NewLine
                            fReturnValue &= "</div>" & Environment.NewLine
                        End If

                        ' The share and subscribe links appear only for a caller with a positive
                        ' id.
                        If (RequestInformationRef.CallerId > 0) Then
                            If (CustomParams.Item("BlogShareType") = "UserBlog") Then
                                ' Each returned string is expected to look like "folderId,status".
                                ' The last entry whose folder equals BlogID sets shareStatus, and
                                ' the value stays 0 when none match.
                                Dim shareContainingFolders As List(Of String) = myContent.GetWorkSpaceShare(myContent.RequestInformation.UserId, CType(0, Common.EkEnumeration.WorkSpace))
                                Dim shareStatus As Integer = 0
                                For Each shareContainingFolder As String In shareContainingFolders
                                    Dim shareContainingFolderArray() As String = shareContainingFolder.Split(","c)
                                    ' The string is compared with the Long BlogID through VB's
                                    ' implicit conversion.
                                    If (shareContainingFolderArray(0) = BlogID) Then
                                        shareStatus = CType(shareContainingFolderArray(1), Integer)
                                    End If
                                Next
                                ' "$" in the unique id becomes "_" so the id is usable as an HTML
                                ' id. The same converted id is used as inlineId in the share
                                ' links.
                                fReturnValue &= "<div style=""display:none;width:100%;"" id=""" & scUniqueID.ToString.Replace("$", "_") & "_BlogShare"">"
                                fReturnValue &= "<table class=""EkWksShareFolders"">"
                                fReturnValue &= "<tr><th></th><th>" & Me.EkMsgRef.GetMessage("lbl public") & "</th>"
                                fReturnValue &= "<th>" & Me.EkMsgRef.GetMessage("lbl friends") & "</th><th>" & Me.EkMsgRef.GetMessage("lbl selected friends") & "</th>"
                                fReturnValue &= "<th>" & Me.EkMsgRef.GetMessage("lbl private") & "</th></tr>"
                                fReturnValue &= "<tr><td class=""EkWksName""></td>"
                                ' The four radios share one name, so only one can be checked.
                                ' Their ids end in the values 1, 2, 3 and 0, which lets the script
                                ' below find each one by appending its loop index.
                                fReturnValue &= "<td class=""EkWksChoice""><input type=""radio"" value=""1"" " & IIf(shareStatus = 1, "checked", "") & " name=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & """ id=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & "1""/></td>"
                                fReturnValue &= "<td class=""EkWksChoice""><input type=""radio"" value=""2"" " & IIf(shareStatus = 2, "checked", "") & " name=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & """ id=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & "2""/></td>"
                                fReturnValue &= "<td class=""EkWksChoice""><input type=""radio"" value=""3"" " & IIf(shareStatus = 3, "checked", "") & " name=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & """ id=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & "3""/></td>"
                                fReturnValue &= "<td class=""EkWksChoice""><input type=""radio"" value=""0"" " & IIf(shareStatus = 0, "checked", "") & " name=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & """ id=""" & scUniqueID & "_workspace_choice_" & BlogID.ToString & "0""/></td>"
                                fReturnValue &= "</tr>"
                                fReturnValue &= "<tr><td></td><td colspan=""4""><input type=""button"" class=""EkTB_Button"" onclick=""ektb_remove();TellaraAjaxBlogShare();"" value=""Share""/>"
                                fReturnValue &= "&#160;<input type=""button"" class=""EkTB_Button"" onclick=""ektb_remove();"" alt=""" & Me.EkMsgRef.GetMessage("close title") & """ title=""" & Me.EkMsgRef.GetMessage("close title") & """ value=""Cancel"" /></td></tr>"
                                fReturnValue &= "</table>"
                                fReturnValue &= "</div>"

                                fReturnValue &= "<div><a href=""#EkTB_inline?height=150&width=350&inlineId=" & scUniqueID.ToString.Replace("$", "_") & "_BlogShare"" onclick=""ektb_show('Share Blog', this.href, this.rel);return false;""><img border=""0"" src=""" & Me.AppImgPath & "/workspace/folder_lock.gif"" /></a> <a href=""#EkTB_inline?height=150&width=350&inlineId=" & scUniqueID.ToString.Replace("$", "_") & "_BlogShare"" onclick=""ektb_show('Share Blog', this.href, this.rel);return false;"">" & Me.EkMsgRef.GetMessage("lbl share") & "</a></div>" & Environment.NewLine
                                fReturnValue &= "<script language=""javascript"" type=""text/javascript"">function TellaraAjaxBlogShare() { "
                                fReturnValue &= "var val = '1';"
                                ' Checks ids ending 0 to 3 and keeps the index of the checked
                                ' radio, which equals its value. When none is checked, '1' is
                                ' sent.
                                fReturnValue &= "for (var i=0; i < 4; i++) {"
                                fReturnValue &= "  if (document.getElementById('" & scUniqueID & "_workspace_choice_" & BlogID.ToString & "' + i).checked)"
                                fReturnValue &= "  {"
                                fReturnValue &= "      val = i;"
                                fReturnValue &= "  }"
                                fReturnValue &= "}"
                                ' Posts the chosen option for this blog to AJAXBase.aspx with
                                ' action ShareUserBlog. The response is ignored.
                                fReturnValue &= "ektjq.post('" & ApplicationPath & "AJAXBase.aspx?action=ShareUserBlog&BlogId=" & BlogID.ToString & "&shareoption=' + val, '',"
                                fReturnValue &= "function (data) {"
                                fReturnValue &= " "
                                fReturnValue &= "});"
                                fReturnValue &= "return false;}</script>"

                            End If
                            ' In single-post view, comments must be enabled on the blog, and the
                            ' link subscribes to the post (objecttype=blogpost). In other views it
                            ' subscribes to the blog (objecttype=blog). Both need the read-only
                            ' permission condition.
                            If multientry Then
                                If bRet.EnableComments AndAlso ((permissions.Count = 1) OrElse ((permissions.Count > 1) AndAlso (permissions.Item("ReadOnly") = True))) Then
                                    fReturnValue &= "<div><a href=""" & EncodeUrlAttribute(urlpath & "?" & GetCustomValue("DynamicDisplayModeParameter", "g", CustomParams) & "=notification&" & GetCustomValue("DynamicObjectIdParameter", "objectid", CustomParams) & "=" & blogpostid.ToString() & "&" & GetCustomValue("DynamicObjectTypeParameter", "objecttype", CustomParams) & "=blogpost&" & CustomParams.Item("dynamicparameter") & "=" & BlogID & customQueryString) & """><img border=""0"" src=""" & Me.AppImgPath & "icon_email.gif"" /></a> <a href=""" & EncodeUrlAttribute(urlpath & "?" & GetCustomValue("DynamicDisplayModeParameter", "g", CustomParams) & "=notification&" & GetCustomValue("DynamicObjectIdParameter", "objectid", CustomParams) & "=" & blogpostid.ToString() & "&" & GetCustomValue("DynamicObjectTypeParameter", "objecttype", CustomParams) & "=blogpost&" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & bRet.BlogID & customQueryString) & """>" & Me.EkMsgRef.GetMessage("lbl subscribe") & "</a></div>" & Environment.NewLine
                                End If
                            ElseIf (permissions.Count = 1) OrElse ((permissions.Count > 1) AndAlso (permissions.Item("ReadOnly") = True)) Then
                                fReturnValue &= "<div><a href=""" & EncodeUrlAttribute(urlpath & "?" & GetCustomValue("DynamicDisplayModeParameter", "g", CustomParams) & "=notification&" & GetCustomValue("DynamicObjectIdParameter", "objectid", CustomParams) & "=" & BlogID.ToString() & "&" & GetCustomValue("DynamicObjectTypeParameter", "objecttype", CustomParams) & "=blog&" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & bRet.BlogID & customQueryString) & """><img border=""0"" src=""" & Me.AppImgPath & "icon_email.gif"" /></a> <a href=""" & EncodeUrlAttribute(urlpath & "?" & GetCustomValue("DynamicDisplayModeParameter", "g", CustomParams) & "=notification&" & GetCustomValue("DynamicObjectIdParameter", "objectid", CustomParams) & "=" & BlogID.ToString() & "&" & GetCustomValue("DynamicObjectTypeParameter", "objecttype", CustomParams) & "=blog&" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & bRet.BlogID & customQueryString) & """>" & Me.EkMsgRef.GetMessage("lbl subscribe") & "</a></div>" & Environment.NewLine
                            End If

                        End If

                        ' Sidebar order: calendar, blog roll, archive, categories and recent
                        ' posts. Each is built into its local earlier and wrapped here in a div
                        ' whose id starts with scUniqueID.
                        fReturnValue &= "<div id=""" & scUniqueID & "_bcCalendar"">" & Environment.NewLine
                        fReturnValue &= blogcal & Environment.NewLine
                        fReturnValue &= "</div>" & Environment.NewLine

                        fReturnValue &= "<h4>" & Me.EkMsgRef.GetMessage("lbl blog roll") & "</h4>" & Environment.NewLine
                        fReturnValue &= "<div id=""" & scUniqueID & "_brRoll"">" & Environment.NewLine
                        fReturnValue &= bloglistings & Environment.NewLine
                        fReturnValue &= "</div>" & Environment.NewLine

                        fReturnValue &= "<h4>" & Me.EkMsgRef.GetMessage("lbl blog archive") & "</h4>" & Environment.NewLine
                        fReturnValue &= "<div id=""" & scUniqueID & "_baArchive"">" & Environment.NewLine
                        fReturnValue &= blogarch & Environment.NewLine
                        fReturnValue &= "</div>" & Environment.NewLine

                        fReturnValue &= "<h4>" & Me.EkMsgRef.GetMessage("lbl blog cat") & "</h4>" & Environment.NewLine
                        fReturnValue &= "<div id=""" & scUniqueID & "_bcCat"">" & Environment.NewLine
                        fReturnValue &= blogcat & Environment.NewLine
                        fReturnValue &= "</div>" & Environment.NewLine

                        fReturnValue &= "<h4>" & Me.EkMsgRef.GetMessage("lbl blog recent") & "</h4>" & Environment.NewLine
                        fReturnValue &= "<div id=""" & scUniqueID & "_brpRecent"">" & Environment.NewLine
                        fReturnValue &= blogrecent & Environment.NewLine
                        fReturnValue &= "</div>" & Environment.NewLine

                        fReturnValue &= "</div>" & Environment.NewLine
                    End If

                    ' Closes the outer "blog" div and adds an empty "closeblog" div after it.
                    fReturnValue &= "</div><div class=""closeblog""></div>" & Environment.NewLine
                End If
            End If


        Catch ex As Exception
            EkException.ThrowException(ex)


        Finally
            ' Runs on success and on failure, so a LangID switch made in the post or add/edit
            ' branches never stays on RequestInformationRef.
            If ((RequestInformationRef.ContentLanguage <> currentLangID)) Then
                RequestInformationRef.ContentLanguage = currentLangID
            End If
        End Try

        ' Returns an empty string when LoadBlog found nothing, and otherwise the accumulated
        ' markup.
        Return (fReturnValue)
    End Function

    ''' <summary>
    ''' Decodes before encoding so entities already present are not encoded twice. For example,
    ''' "a?x=1&amp;amp;y=2" decodes to "a?x=1&amp;y=2" and comes back as "a?x=1&amp;amp;y=2".
    ''' </summary>
    Private Shared Function EncodeUrlAttribute(ByVal url As String) As String
        Return System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.HtmlDecode(url))
    End Function

    ''' <summary>
    ''' Escapes twice, because the value is read by JavaScript twice: once as the outer setTimeout
    ''' string and again as the inner single-quoted string. The second pass escapes the backslashes
    ''' added by the first, so a backslash in the URL becomes four.
    ''' </summary>
    Private Shared Function EncodeNestedScriptString(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.JavaScriptStringEncode(value))
    End Function

    ''' <summary>
    ''' For URLs placed in a single-quoted script string inside an HTML attribute. The value is
    ''' HTML-decoded, escaped for JavaScript, then HTML-encoded for the attribute.
    ''' </summary>
    Private Shared Function EncodeScriptAttribute(ByVal url As String) As String
        Return System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.HtmlDecode(url)))
    End Function

#End Region

#End Region

End Class
