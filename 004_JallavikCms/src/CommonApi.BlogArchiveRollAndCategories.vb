Imports System.Security.Principal
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Interfaces.CommerceAPI
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.MembershipUserGroupAPI
Imports Jallavik.Cms.Interfaces.Organization
Imports Jallavik.Cms.Interfaces.ServiceAPI
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Personalization
Imports Jallavik.Cms.PromoAPI
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext


Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider

#Region " private Methods"

    ''' <summary>
    ''' Builds the HTML fragments for blog widgets: archive lists by year or by month, blog roll
    ''' links, category links, an RSS link with a matching head tag, and the entry points for the
    ''' calendar. It also collects one post's title and body into a hashtable, and cleans up
    ''' query-string text. Most public overloads fill in defaults, such as a Nothing hashtable or
    ''' language 0, and hand off to a Protected overload that takes CustomParams ByRef. In those
    ''' overloads, GetCustomValue lookups choose the query-string parameter names, falling back to
    ''' literals such as "blogid" or "blogyear", and supply extra query values. Overloads that take
    ''' an id first load the data through LoadBlog, LoadBlogRoll or EkContentRef, while the others
    ''' render the data they are given. Errors are passed to EkException.ThrowException.
    ''' </summary>
    Private Function FixEncodedQueryStrings(ByVal params As String) As String
        Dim char_to_trim As Char() = {Microsoft.VisualBasic.ChrW(38)}
        ' Encoded ampersands are decoded before trimming, so an encoded separator at either end is
        ' also removed. For example, "&amp;a=1&amp;b=2&" becomes "&a=1&b=2&" and then "a=1&b=2".
        params = params.Replace("&amp;", "&")
        params = params.TrimStart(char_to_trim)
        params = params.TrimEnd(char_to_trim)
        Return params
    End Function

    ''' <summary>
    ''' Scans _Blog.Content for the post whose Id equals DisplayPost and adds "title", "xml" and
    ''' "contenthtml" to customparams. Hashtable.Add raises an error if a key is already present,
    ''' and the inner Catch swallows that error.
    ''' </summary>
    Private Sub GetBlogEntryValues(ByVal _Blog As BlogData, ByVal DisplayPost As Long, ByRef customparams As Hashtable)
        Try
            If (Not _Blog Is Nothing) Then
                Dim Blogposts As ContentBase() = _Blog.Content
                If (Not _Blog.Content Is Nothing) Then
                    For i As Integer = 0 To _Blog.Content.Length - 1
                        If DisplayPost = _Blog.Content(i).Id Then
                            ' Any exception for this post is swallowed here. Keys added before the
                            ' failure stay in customparams, and the scan goes on to the remaining
                            ' posts.
                            Try
                                customparams.Add("title", _Blog.Content(i).Title)
                                ' "title" is added for every matching post, but the body keys are
                                ' added only when FindPostID does not return -1.
                                If CInt(FindPostID(Blogposts(i).Id, _Blog.Content)) <> -1 Then
                                    If (Not _Blog.Content(i).Categories Is Nothing) AndAlso (_Blog.Content(i).Categories.Length > 0) Then
                                        Dim catresult As New StringBuilder()

                                        For k As Integer = 0 To _Blog.Content(i).Categories.Length - 1
                                            If _Blog.Content(i).Categories(k).ToString().Length > 0 Then
                                                Dim tempstring As String = ""
                                                tempstring = _Blog.Content(i).Categories(k).ToString().Replace("~@~@~", ";")
                                                catresult.Append(tempstring)
                                                If (k <> (_Blog.Content(i).Categories.Length - 1)) Then
                                                    catresult.Append(", ")
                                                End If
                                            End If
                                        Next
                                    End If
                                    ' Only Content and Forms posts can take the XSLT branch. Every
                                    ' other type stores its raw Html as "contenthtml" with an
                                    ' empty "xml".
                                    If (Blogposts(i).ContentType = EkEnumeration.CMSContentType.Content) Or (Blogposts(i).ContentType = EkEnumeration.CMSContentType.Forms) Then
                                        ' The blog is cast to FolderData to read XmlConfiguration.
                                        ' A post needs an XMLCollectionID above 0 and a non-null
                                        ' configuration list to be transformed.
                                        If Blogposts(i).XMLCollectionID > 0 AndAlso (Not CType(_Blog, FolderData).XmlConfiguration Is Nothing) Then
                                            For j As Integer = 0 To CType(_Blog, FolderData).XmlConfiguration.Length - 1
                                                If CType(_Blog, FolderData).XmlConfiguration(j).Id = Blogposts(i).XMLCollectionID Then
                                                    ' DefaultXslt "1" to "5" picks Xslt1 to Xslt5,
                                                    ' prefixed with PhysicalPath and transformed as a
                                                    ' file (True). For example, "3" uses PhysicalPath &
                                                    ' Xslt3. Any other value transforms with
                                                    ' PackageDisplayXslt passed as a string (False). If
                                                    ' no configuration Id matches, neither "xml" nor
                                                    ' "contenthtml" is added.
                                                    Select Case CType(_Blog, FolderData).XmlConfiguration(j).DefaultXslt
                                                        Case "1"
                                                            customparams.Add("xml", Blogposts(i).Html)
                                                            customparams.Add("contenthtml", TransformXsltPackage(Blogposts(i).Html, CType(_Blog, FolderData).XmlConfiguration(j).PhysicalPath & CType(_Blog, FolderData).XmlConfiguration(j).Xslt1, True))
                                                            ' Leaving at the first matching configuration keeps
                                                            ' the two Add calls from running twice and raising a
                                                            ' duplicate-key error.
                                                            Exit For
                                                        Case "2"
                                                            customparams.Add("xml", Blogposts(i).Html)
                                                            customparams.Add("contenthtml", TransformXsltPackage(Blogposts(i).Html, CType(_Blog, FolderData).XmlConfiguration(j).PhysicalPath & CType(_Blog, FolderData).XmlConfiguration(j).Xslt2, True))
                                                            Exit For
                                                        Case "3"
                                                            customparams.Add("xml", Blogposts(i).Html)
                                                            customparams.Add("contenthtml", TransformXsltPackage(Blogposts(i).Html, CType(_Blog, FolderData).XmlConfiguration(j).PhysicalPath & CType(_Blog, FolderData).XmlConfiguration(j).Xslt3, True))
                                                            Exit For
                                                        Case "4"
                                                            customparams.Add("xml", Blogposts(i).Html)
                                                            customparams.Add("contenthtml", TransformXsltPackage(Blogposts(i).Html, CType(_Blog, FolderData).XmlConfiguration(j).PhysicalPath & CType(_Blog, FolderData).XmlConfiguration(j).Xslt4, True))
                                                            Exit For
                                                        Case "5"
                                                            customparams.Add("xml", Blogposts(i).Html)
                                                            customparams.Add("contenthtml", TransformXsltPackage(Blogposts(i).Html, CType(_Blog, FolderData).XmlConfiguration(j).PhysicalPath & CType(_Blog, FolderData).XmlConfiguration(j).Xslt5, True))
                                                            Exit For
                                                        Case Else
                                                            customparams.Add("xml", Blogposts(i).Html)
                                                            customparams.Add("contenthtml", TransformXsltPackage(Blogposts(i).Html, CType(_Blog, FolderData).XmlConfiguration(j).PackageDisplayXslt, False))
                                                            Exit For
                                                    End Select
                                                End If
                                            Next
                                        Else
                                            customparams.Add("xml", "")
                                            customparams.Add("contenthtml", Blogposts(i).Html)
                                        End If
                                    Else
                                        customparams.Add("xml", "")
                                        customparams.Add("contenthtml", Blogposts(i).Html)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Only failures outside the per-post Try reach this point, for example a failure while
            ' reading _Blog.Content.
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region " GetBlogArchiveString"

    ''' <summary>
    ''' Passes Nothing for CustomParams, so every GetCustomValue call below uses its literal
    ''' default.
    ''' </summary>
    Public Function GetBlogArchiveString(ByVal _Blog As BlogData, ByVal ArchiveMode As EkEnumeration.BlogArchiveMode, ByVal urlpath As String, Optional ByVal MaxResults As Integer = 0) As String
        Return GetBlogArchiveString(_Blog, ArchiveMode, urlpath, MaxResults, Nothing)
    End Function

    ''' <summary>
    ''' This function returns the blog archive string of a blog for the given archive mode.
    ''' </summary>
    Protected Function GetBlogArchiveString(ByVal _Blog As BlogData, ByVal ArchiveMode As EkEnumeration.BlogArchiveMode, ByVal urlpath As String, ByVal MaxResults As Integer, ByRef CustomParams As Hashtable) As String
        ' Starts as an empty array, so the loops do nothing until PostYears or PostMonths replaces
        ' it.
        Dim blogpostsmonth As DateTime() = CType(Array.CreateInstance(GetType(DateTime), 0), DateTime())
        Dim result As New StringBuilder()
        Dim tempLangId As Integer = ContentLanguage
        Try

            ' A ContentLanguage below 1 is replaced with DefaultContentLanguage before it is used
            ' as a culture id.
            If (tempLangId < 1) Then
                tempLangId = DefaultContentLanguage
            End If

            Dim cultureinfo As CultureInfo
            Try
                ' If CultureInfo rejects the id, the fixed id 1033 is used instead, so month names
                ' can still be read.
                cultureinfo = New CultureInfo(tempLangId, False)
            Catch ex As Exception
                cultureinfo = New CultureInfo(1033, False)
            End Try
            Dim datetimeinfo As New DateTimeFormatInfo()
            Dim datetimeinfocurrent As DateTimeFormatInfo = datetimeinfo.CurrentInfo
            ' Only MonthNames from this culture's format is used, and only in month mode.
            datetimeinfo = cultureinfo.DateTimeFormat
            Dim m_refContentApi = EkContentRef
            result.Append("<div class=""blogArchive""><ul>")
            ' Year mode renders one list item per PostYears entry, in the order given. With
            ' default names the link is urlpath?blogyear=Y&amp;blogid=ID, followed by
            ' ExternalQuerystringValues exactly as supplied.
            If (ArchiveMode = EkEnumeration.BlogArchiveMode.Year) Then
                blogpostsmonth = _Blog.PostYears.ToArray()
                For i As Integer = 0 To blogpostsmonth.Length - 1
                    result.Append("<li>")
                    result.Append("<a href=""" & urlpath & "?" & GetCustomValue("DynamicBlogYearParameter", "blogyear", CustomParams) & "=" & blogpostsmonth(i).Year & "&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & _Blog.BlogID & GetCustomValue("ExternalQuerystringValues", "", CustomParams) & """>" & blogpostsmonth(i).Year & "</a>")
                    result.Append("</li>")
                Next
            Else
                blogpostsmonth = _Blog.PostMonths.ToArray()
                For i As Integer = 0 To blogpostsmonth.Length - 1
                    result.Append("<li>")
                    ' MonthNames is zero-based, so month 3 reads index 2. The link text is the
                    ' culture's month name, a space, and the year.
                    result.Append("<a href=""" & urlpath & "?" & GetCustomValue("DynamicBlogMonthParameter", "blogmonth", CustomParams) & "=" & blogpostsmonth(i).Month & "&amp;" & GetCustomValue("DynamicBlogYearParameter", "blogyear", CustomParams) & "=" & blogpostsmonth(i).Year & "&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & _Blog.BlogID & GetCustomValue("ExternalQuerystringValues", "", CustomParams) & """>" & datetimeinfo.MonthNames(Month(blogpostsmonth(i)) - 1) & " " & blogpostsmonth(i).Year & "</a>")
                    result.Append("</li>")
                Next
            End If
            result.Append("</ul></div>")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' If ThrowException returns instead of throwing, the markup built before the failure is
        ' still returned.
        Return result.ToString()
    End Function

    ''' <summary>
    ''' This function returns the blog archive string using blogid and the archive mode
    ''' </summary>
    Public Function GetBlogArchiveString(ByVal blogid As Long, ByVal ArchiveMode As EkEnumeration.BlogArchiveMode, ByVal urlpath As String, Optional ByVal DynamicParameter As String = "") As String
        ' Uses LangID 0, so the culture comes from ContentLanguage and 0 is passed on to the post
        ' date lookups.
        Return Me.GetBlogArchiveString(blogid, ArchiveMode, urlpath, 0, DynamicParameter)
    End Function

    ''' <summary>
    ''' This function returns the blog archive string using blogid and the archive mode
    ''' </summary>
    Public Function GetBlogArchiveString(ByVal blogid As Long, ByVal ArchiveMode As EkEnumeration.BlogArchiveMode, ByVal urlpath As String, ByVal LangID As Integer, Optional ByVal DynamicParameter As String = "") As String
        Dim custparms As Hashtable = Nothing
        ' custparms is Nothing, so every parameter name falls back to its default.
        Return Me.GetBlogArchiveString(blogid, ArchiveMode, urlpath, LangID, DynamicParameter, custparms)
    End Function

    ''' <summary>
    ''' This function returns the blog archive string using blogid and the archive mode
    ''' </summary>
    Protected Function GetBlogArchiveString(ByVal blogid As Long, ByVal ArchiveMode As EkEnumeration.BlogArchiveMode, ByVal urlpath As String, ByVal LangID As Integer, ByVal DynamicParameter As String, ByRef CustomParams As Hashtable) As String
        Dim blogpostsmonth As DateTime() = CType(Array.CreateInstance(GetType(DateTime), 0), DateTime())
        Dim result As New StringBuilder()
        Try
            Dim cultureinfo As CultureInfo
            Try
                ' A positive LangID sets the culture. Otherwise ContentLanguage is used, and an id
                ' that CultureInfo rejects falls back to 1033.
                cultureinfo = New CultureInfo(If(LangID > 0, LangID, ContentLanguage), False)
            Catch ex As Exception
                cultureinfo = New CultureInfo(1033, False)
            End Try
            Dim datetimeinfo As New DateTimeFormatInfo()
            Dim datetimeinfocurrent As DateTimeFormatInfo = datetimeinfo.CurrentInfo
            datetimeinfo = cultureinfo.DateTimeFormat
            Dim m_refContentApi = EkContentRef

            If (ArchiveMode = EkEnumeration.BlogArchiveMode.Year) Then
                ' Dates come from EkContentRef using the LangID as given, even 0, rather than from
                ' a loaded BlogData.
                blogpostsmonth = m_refContentApi.GetPostYears(blogid, LangID).ToArray()
            Else
                blogpostsmonth = m_refContentApi.GetPostMonths(blogid, LangID).ToArray()
            End If
            result.Append("<div class=""blogArchive""><ul>")
            ' One loop serves both modes and checks ArchiveMode for each item. With no dates, the
            ' result is an empty list wrapper.
            For i As Integer = 0 To blogpostsmonth.Length - 1
                If (ArchiveMode = EkEnumeration.BlogArchiveMode.Year) Then
                    result.Append("<li>")
                    result.Append("<a href=""" & urlpath & "?" & GetCustomValue("DynamicBlogYearParameter", "blogyear", CustomParams) & "=" & blogpostsmonth(i).Year & "&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & blogid.ToString() & GetCustomValue("ExternalQuerystringValues", "", CustomParams) & """>" & blogpostsmonth(i).Year & "</a>")
                    result.Append("</li>")
                Else
                    result.Append("<li>")
                    result.Append("<a href=""" & urlpath & "?" & GetCustomValue("DynamicBlogMonthParameter", "blogmonth", CustomParams) & "=" & blogpostsmonth(i).Month & "&" & GetCustomValue("DynamicBlogYearParameter", "blogyear", CustomParams) & "=" & blogpostsmonth(i).Year & "&amp;" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & blogid.ToString() & GetCustomValue("ExternalQuerystringValues", "", CustomParams) & """>" & datetimeinfo.MonthNames(Month(blogpostsmonth(i)) - 1) & " " & blogpostsmonth(i).Year & "</a>")
                    result.Append("</li>")
                End If
            Next
            result.Append("</ul></div>")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result.ToString()
    End Function

#End Region

#Region " Get Blog Roll "

    ''' <summary>
    ''' Returns a string of <div class="blogRoll"><ul><li><a href="URL">TITLE</a></li></ul></div>
    ''' </summary>
    Public Function GetBlogRoll(ByVal BlogID As Long) As String
        Dim reqinfo As New BlogRoll()
        Try
            ' The new BlogRoll created above is replaced by whatever LoadBlogRoll returns,
            ' including Nothing, which renders as "".
            reqinfo = LoadBlogRoll(BlogID)
            Return GetBlogRoll(reqinfo, BlogID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' This line is reached only if ThrowException returns without throwing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a string of <div class="blogRoll"><ul><li><a href="URL">TITLE</a></li></ul></div>
    ''' </summary>
    Public Function GetBlogRoll(ByVal _Blog As BlogData, ByVal BlogID As Long) As String
        Try
            ' A Nothing _Blog makes reading BlogRoll throw, and that exception goes to
            ' ThrowException.
            Return GetBlogRoll(_Blog.BlogRoll, BlogID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a string of <div class="blogRoll"><ul><li><a href="URL">TITLE</a></li></ul></div>
    ''' </summary>
    Public Function GetBlogRoll(ByVal _BlogRoll As BlogRoll, ByVal BlogID As Long) As String
        Return GetBlogRoll(_BlogRoll, BlogID, Nothing)
    End Function

    ''' <summary>
    ''' Returns a string of <div class="blogRoll"><ul><li><a href="URL" REL=RELATIONSHIP>TITLE</a></li></ul></div>
    ''' </summary>
    Protected Function GetBlogRoll(ByVal _BlogRoll As BlogRoll, ByVal BlogID As Long, ByRef CustomParams As Hashtable) As String
        ' Removes runs of "&" or "&amp;" from both ends so the value can follow a "?". For
        ' example, "&amp;a=1&b=2&" becomes "a=1&b=2", and then "?a=1&b=2" below.
        Dim ExternalQs As String = Regex.Replace(GetCustomValue("ExternalQuerystringValues", "", CustomParams), "^(?:&amp;|&)+|(?:&amp;|&)+$", "")

        If ExternalQs.Length > 0 Then
            ExternalQs = "?" & ExternalQs
        End If
        Try
            Dim result As String
            ' A Nothing roll or an empty Items array gives "" rather than an empty wrapper.
            If (Not _BlogRoll Is Nothing) Then
                If (Not _BlogRoll.Items Is Nothing) AndAlso (_BlogRoll.Items.Length > 0) Then
                    result = "<div class=""blogRoll""><ul>"
                    For i As Integer = 0 To _BlogRoll.Items.Length - 1
                        ' URL, relationship, description and link name are each HTML-encoded.
                        ' ExternalQs is appended after the encoded URL without further encoding,
                        ' and every link opens in a new window.
                        result += "<li><a href=""" & EkFunctions.HtmlEncode(_BlogRoll.Items(i).URL) & ExternalQs & """ target=""_blank"" rel=""" & EkFunctions.HtmlEncode(_BlogRoll.Items(i).Relationship) & """ class=""blogrolllink"" title=""" & EkFunctions.HtmlEncode(_BlogRoll.Items(i).ShortDescription) & """>" & EkFunctions.HtmlEncode(_BlogRoll.Items(i).LinkName) & "</a></li>"
                    Next
                    result += "</ul></div>"
                Else
                    result = ""
                End If
            Else
                result = ""
            End If

            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region " GetBlogCategories "

    ''' <summary>
    ''' Returns a string of <div class="blogCategories"><ul><li><a href=""></a></li></ul></div> 
    ''' </summary>
    Public Function GetBlogCategories(ByVal BlogID As Long, ByVal URLPath As String) As String
        ' Passes langID 0 to the loading overload.
        Return GetBlogCategories(BlogID, URLPath, 0)
    End Function
    Public Function GetBlogCategories(ByVal BlogID As Long, ByVal URLPath As String, ByVal langID As Integer) As String
        Dim reqinfo As New BlogData()
        Try
            ' The date is built from the UTC clock as month/day/year with no zero padding, and -1
            ' is passed as the third argument. A Nothing result renders as "" in the overload that
            ' takes a BlogData.
            reqinfo = LoadBlog(BlogID, System.DateTime.UtcNow.Month & "/" & System.DateTime.UtcNow.Day & "/" & System.DateTime.UtcNow.Year, -1, langID)
            Return GetBlogCategories(reqinfo, BlogID, URLPath)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function GetBlogRSS(ByVal blogID As Long, ByVal header As System.Web.UI.HtmlControls.HtmlHead) As String
        Return GetBlogRSS(blogID, header, Nothing)
    End Function

    Protected Function GetBlogRSS(ByVal blogID As Long, ByVal header As System.Web.UI.HtmlControls.HtmlHead, ByRef CustomParams As Hashtable) As String
        Dim _myBlog As BlogData = Nothing
        Try
            ' InitEcm runs first, and m_RequestInformation is initialized only when it is still
            ' Nothing, because its ContentLanguage is read next.
            InitEcm()
            If m_RequestInformation Is Nothing Then
                InitializeRequestInformation()
            End If
            Dim langid As Integer = m_RequestInformation.ContentLanguage
            ' The request's ContentLanguage is used when it is nonzero. Otherwise
            ' Me.ContentLanguage is used.
            If langid <> 0 Then
                ' The date is the UTC time formatted by DateTime.ToString() in the current
                ' culture, and -3 is passed as the third argument.
                _myBlog = LoadBlog(blogID, DateTime.UtcNow.ToString(), -3, langid)
            Else
                _myBlog = LoadBlog(blogID, DateTime.UtcNow.ToString(), -3, Me.ContentLanguage)
            End If

            Dim _MessageHelper As New EkMessageHelper(m_RequestInformation)
            Dim _Link As New StringBuilder
            ' With the defaults, the link is AppPath & "blogs/blogrss.aspx?blog=" & blogID,
            ' followed by ExternalQuerystringValues. The same link is used in both the visible
            ' anchor and the head tag.
            _Link.Append(GetCustomValue("RssTemplate", AppPath & "blogs/blogrss.aspx", CustomParams) & "?blog=")
            _Link.Append(blogID.ToString & GetCustomValue("ExternalQuerystringValues", "", CustomParams))
            Dim LinkString As New StringBuilder
            LinkString.Append("<div class=""blogRSS""><a href=""")
            LinkString.Append(_Link)
            LinkString.Append("""><img border=""0"" src=""")
            LinkString.Append(AppImgPath)
            LinkString.Append("feed-icon16x16.gif"" alt=""")
            LinkString.Append(_MessageHelper.GetMessage("alt rss img"))
            LinkString.Append(""" /></a></div>")
            Dim HeadString As New StringBuilder
            Dim ActualTitle As String = String.Empty
            If Not _myBlog Is Nothing Then
                ActualTitle = EkFunctions.HtmlEncode(_myBlog.Title)
            End If
            ' The title is the HTML-encoded blog title, or empty when no blog was loaded.
            HeadString.Append("<link rel=""alternate"" type=""application/atom+xml"" title=""").Append(ActualTitle).Append(""" href=""").Append(_Link).Append(""" />")
            Dim Listcontrol As New System.Web.UI.LiteralControl(HeadString.ToString)
            ' With a usable header, the alternate link goes into the page head. Otherwise it is
            ' appended to the returned markup, so the feed link is still emitted.
            If Not header Is Nothing AndAlso Not header.Controls Is Nothing Then
                header.Controls.Add(Listcontrol)
            Else
                LinkString.Append(HeadString)
            End If
            Return LinkString.ToString
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a string of <div class="blogCategories"><ul><li><a href=""></a></li></ul></div> 
    ''' </summary>
    Public Function GetBlogCategories(ByVal _Blog As BlogData, ByVal BlogID As Long, ByVal URLPath As String) As String
        Return GetBlogCategories(_Blog, BlogID, URLPath, Nothing)
    End Function
    ''' <summary>
    ''' Returns a string of <div class="blogCategories"><ul><li><a href=""></a></li></ul></div> 
    ''' </summary>
    Protected Function GetBlogCategories(ByVal _Blog As BlogData, ByVal BlogID As Long, ByVal URLPath As String, _
            ByRef CustomParams As Hashtable) As String
        Dim result As String
        Try
            If (Not _Blog Is Nothing) Then
                If (Not _Blog.Categories Is Nothing) AndAlso (_Blog.Categories.Length > 0) Then
                    result = "<div class=""blogCategories""><ul>"
                    For i As Integer = 0 To _Blog.Categories.Length - 1
                        ' The category is URL-encoded and then HTML-encoded together with the
                        ' parameter names, so the "&" between the two pairs is written as "&amp;".
                        ' ExternalQuerystringValues is appended outside that encoding, and the
                        ' link text is the HTML-encoded category.
                        result += "<li><a href=""" & URLPath & "?" & EkFunctions.HtmlEncode(GetCustomValue("DynamicCatagoryParameter", "category", CustomParams) & "=" & EkFunctions.UrlEncode(_Blog.Categories(i).ToString()) & "&" & GetCustomValue("dynamicparameter", "blogid", CustomParams) & "=" & BlogID) & GetCustomValue("ExternalQuerystringValues", "", CustomParams) & """ class=""blogcatlink"">" & EkFunctions.HtmlEncode(_Blog.Categories(i).ToString()) & "</a></li>"
                    Next
                    result += "</ul></div>"
                Else
                    ' An empty or Nothing category list gives "" rather than an empty wrapper.
                    result = ""
                End If
            Else
                result = ""
            End If

            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region " GetBlogCalendar "

    ''' <summary>
    ''' get Calender string of a Blog.
    ''' </summary>
    Public Function GetBlogCalendar(ByVal BlogID As Long, ByVal URLpath As String, ByVal blogdate As Date, ByVal calmonth As Integer, ByVal calyear As Integer) As String
        ' Passes LangID 0 to the loading overload.
        Return GetBlogCalendar(BlogID, URLpath, blogdate, calmonth, calyear, 0)
    End Function
    Public Function GetBlogCalendar(ByVal BlogID As Long, ByVal URLpath As String, ByVal blogdate As Date, ByVal calmonth As Integer, ByVal calyear As Integer, ByVal LangID As Integer) As String
        Dim reqinfo As BlogData = Nothing
        Try
            ' The blog is loaded with today's UTC date as month/day/year and -3. Unlike the
            ' category path, a Nothing result returns Nothing instead of rendering.
            reqinfo = LoadBlog(BlogID, DateTime.UtcNow.Month & "/" & DateTime.UtcNow.Day & "/" & DateTime.UtcNow.Year, -3, LangID)
            If (reqinfo Is Nothing) Then
                Return Nothing
            Else
                ' calmonth and calyear are passed on unchanged, and blogdate decides which month
                ' is drawn.
                Return GetBlogCalendar(reqinfo, BlogID, URLpath, blogdate, calmonth, calyear)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' get Calender string of a Blog.
    ''' </summary>
    Public Function GetBlogCalendar(ByVal _Blog As BlogData, ByVal BlogID As Long, ByVal URLpath As String, ByVal blogdate As Date, ByVal calmonth As Integer, ByVal calyear As Integer) As String
        ' Passes Nothing for CustomParams, so the calendar uses the default parameter names.
        Return GetBlogCalendar(_Blog, BlogID, URLpath, blogdate, calmonth, calyear, Nothing)
    End Function

#End Region

End Class
