' Turns form responses into page markup, adds content and taxonomy items through the content API,
' and builds the client script for nested menus. DisplayFormResponse picks its path from markers
' in the response markup. A redirection link can become a poll-result link, an inline histogram
' report rendered through HistogramReportPoll.xslt, a server transfer or redirect, or tagged
' anchors. Designer packages and XSLT packages are applied to the submitted XML. The fullest
' AddContent overload logs the caller in for one call when the instance has no user, then resets
' that state; AddSubMenu recurses over submenu collections, emitting Menu object declarations and
' addMenuItem calls.
Imports System.xml
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms
Imports Jallavik.Cms.Event
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.User
Imports Jallavik.Cms.DynamicParameters
Imports Jallavik.Cms.Modules
Imports Jallavik.Cms.BusinessObjectsSearch.BusinessAPI
Imports System.Web.UI.ScriptManager
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Tag
Imports Jallavik.Cms.Workarea.Framework
Imports Jallavik.Cms.CustomFields
Imports System.Security.Permissions
Imports Jallavik.Cms.Common.EkConstants

Partial Public Class ApplicationAPI
	Inherits ApiSupport

#Region "Forms"

       Private Function DisplayFormResponse(ByRef Teaser As String, ByVal XmlData As String, Optional ByVal FormId As Long = 0, Optional ByVal form_data As FormData = Nothing) As String
           Try
               Dim transform As String
               ' The markers are tested in order, so a teaser containing both a RedirectionLink
               ' and a stylesheet is handled only as a redirection.
               If (Teaser.IndexOf("<RedirectionLink") > -1) Then
                   Dim error_string As String = ""
                   Dim node As XmlNode
                   Dim DOMDoc As New XmlDocument
                   Dim att As XmlAttribute
                   Dim targetValue As String = ""
                   Dim result_url As String
                   Dim xslArgList As New Xsl.XsltArgumentList
                   Try
                       ' A teaser that is not well-formed XML throws an XmlException here; the
                       ' handler below turns its message into an error attribute on the anchors.
                       DOMDoc.LoadXml(Teaser)
                       node = DOMDoc.SelectSingleNode("//a[1]")
                       att = node.Attributes("target")
                       If (IsNothing(att)) Then
                           targetValue = ""
                       Else
                           targetValue = att.Value
                       End If
                       ' Only teasers carrying the report marker render results; other redirection
                       ' links, and report links with any other target, continue to the redirect
                       ' handling below.
                       If Teaser.IndexOf("TellaraReportFormData") > -1 Then
                           ' Targets are compared in lower case, so "_BLANK" and "_blank" behave
                           ' the same.
                           If "_blank" = targetValue.ToLower Then
                               ' The anchor id is passed as the display type. For example,
                               ' ApplicationPath "/cms/", FormId 12, language 1033 and anchor id
                               ' "2" give
                               ' "/cms/poll.aspx?id=12&LangType=1033&display_type=2&display_target=_blank".
                               result_url = Me.ApplicationPath & "poll.aspx?id=" & FormId & "&LangType=" & Me.ContentLanguage & "&display_type=" & node.Attributes("id").Value & "&display_target=" & targetValue.Trim
                               ' Every occurrence of "poll.aspx" in the teaser is replaced, so the
                               ' anchor's href points at the fully qualified poll URL.
                               transform = Teaser.Replace("poll.aspx", result_url)
                               'Replace javascript open function with _blank target to redirect link.
                               transform = transform.Replace("<a", "<a id=""RedirectionLink""")
                               transform &= "<script language=""JavaScript"" type=""text/javascript"" src=""" & Me.ApplicationPath & "java/redirectlink.js""></script>" & ControlChars.CrLf
                               ' The thank-you text and the View Result link go in front of the
                               ' rewritten teaser; the link adds showreport=true to the same URL.
                               transform = "<p>Thank you for your submission.</p><p><a href=""" & result_url & "&showreport=true"" alt=""View Result"" target=""_blank"">View Result</a></p>" & transform
                               Return transform
                           ElseIf "_self" = targetValue.ToLower Then
                               Dim f_data As Object = Nothing
                               Dim submissions As ArrayList = Nothing
                               Dim questions As Hashtable = Nothing
                               Dim submit_count As Long = 0
                               Dim reportSrc As String = ""
                               XmlData = ""
                               ' The submission count feeds both the chart URL and the histogram
                               ' XML.
                               submit_count = EkModuleRef.GetFormSubmissionsByFormId(FormId)
                               ' A FormData passed by the caller is used as is; only when none is
                               ' given is the form loaded by its id.
                               If IsNothing(form_data) Then
                                   f_data = EkModuleRef.GetFormById(FormId)
                               Else
                                   f_data = form_data
                               End If
                               ' CDbl throws when the anchor id is not numeric. Display type 3
                               ' only passes a chart.aspx image source, so submissions and
                               ' questions stay Nothing. The "&amp;" entities are there because
                               ' the URL is embedded in XML.
                               If CDbl(node.Attributes("id").Value) = 3 Then 'display bar char report
                                   reportSrc = Me.ApplicationPath & "chart.aspx?form_page=form_page&amp;grpdisplay=" & node.Attributes("id").Value & "&amp;responses=" & submit_count & "&amp;showAxis=false" & "&amp;formid=" & FormId
                               Else
                                   submissions = EkModuleRef.GetFormDataHistogramById(FormId)
                                   questions = EkModuleRef.GetFormFieldQuestionsById(FormId)
                               End If
                               ' For display types other than 3, reportSrc stays empty and the
                               ' histogram data comes from submissions and questions.
                               XmlData = EkModuleRef.CreateHistogramFormDataXml(f_data, submit_count, submissions, questions, reportSrc)

                               ' A fresh argument list supplies displayType and appPath as
                               ' stylesheet parameters.
                               xslArgList = New Xsl.XsltArgumentList
                               xslArgList.AddParam("displayType", String.Empty, node.Attributes("id").Value)
                               xslArgList.AddParam("appPath", String.Empty, Me.ApplicationPath)
                               Try
                                   Dim bReportAdded As Boolean = False
                                   transform = ""

                                   Try
                                       ' During an asynchronous postback, script inside the
                                       ' returned markup is not executed by the browser, so the
                                       ' refresh script is registered through the page's
                                       ' ScriptManager instead.
                                       If EkFunctions.IsContextValid AndAlso HttpContext.Current.CurrentHandler IsNot Nothing Then
                                           Dim oPageElement As System.Web.UI.Page = HttpContext.Current.CurrentHandler
                                           If oPageElement IsNot Nothing Then
                                               Dim oScrMgr As System.Web.UI.ScriptManager = System.Web.UI.ScriptManager.GetCurrent(oPageElement)
                                               If oScrMgr IsNot Nothing AndAlso oScrMgr.IsInAsyncPostBack Then
                                                   System.Web.UI.ScriptManager.RegisterClientScriptBlock(oPageElement, oPageElement.GetType(), "RefreshReportJS", EkModuleRef.InsertRefreshReportJS("reporttarget=1"), False)
                                                   bReportAdded = True
                                               End If
                                           End If
                                       End If
                                   Catch ex As Exception
                                       If ex IsNot Nothing Then
                                           bReportAdded = False
                                       End If
                                   End Try
                                   ' The refresh script is written either through the
                                   ' ScriptManager or inline before the report markup, never both.
                                   If Not bReportAdded Then

                                       transform = EkModuleRef.InsertRefreshReportJS("reporttarget=1")

                                   End If

                                   transform &= XSLTransform(XmlData, EkFunctions.TellaraMapPath(Me.ApplicationPath & "/controls/forms/HistogramReportPoll.xslt"), True, False, xslArgList, True)

                               Catch ex As Exception
                                   ' A failed transform returns the exception message as the
                                   ' rendered markup.
                                   transform = ex.Message
                               End Try
                               Return transform
                           End If
                       End If

                       ' With no target, an empty one, or "_self", the link is followed on the
                       ' server instead of being shown.
                       If IsNothing(att) OrElse "" = att.Value OrElse "_self" = att.Value.ToLower Then
                           ' The attribute variable now holds href, which the fallback redirects
                           ' below use.
                           att = node.Attributes("href")
                           Dim hrefUrl As String = att.Value
                           'Correct for cases where linkit is returned without ApplicationPath prepended
                           If -1 = hrefUrl.IndexOf(Me.ApplicationPath) And 0 = hrefUrl.IndexOf("linkit.aspx?") Then
                               hrefUrl = Me.ApplicationPath & hrefUrl
                           End If
                           ' An empty qualified URL skips the transfer and goes straight to a
                           ' plain redirect to the href.
                           result_url = Me.QualifyUrlForServerTransfer(hrefUrl)
                           If 0 < result_url.Length Then
                               Try
                                   ' Server.Transfer ends the current request by raising
                                   ' ThreadAbortException, which the next handler swallows by
                                   ' returning an empty string.
                                   If EkFunctions.IsContextValid Then HttpContext.Current.Server.Transfer(result_url, True)
                                   Return ""
                               Catch ex As Threading.ThreadAbortException
                                   Return ""
                               Catch ex2 As Exception
                                   result_url = att.Value
                                   If (result_url.IndexOf("?") >= 1) Then
                                       result_url += "&"
                                   Else
                                       result_url += "?"
                                   End If
                                   If EkFunctions.IsContextValid Then
                                       ' Redirect is called with endResponse False, so the request
                                       ' continues and the method returns an empty string rather
                                       ' than markup.
                                       HttpContext.Current.Response.ContentType = ""
                                       HttpContext.Current.Response.Redirect(result_url, False)
                                   End If
                                   Return ""
                               End Try
                           End If
                           If EkFunctions.IsContextValid Then
                               HttpContext.Current.Response.ContentType = ""
                               HttpContext.Current.Response.Redirect(att.Value, False)
                           End If
                           Return ""
                       End If
                   Catch ex As XmlException
                       Dim error_info As String = ex.Message
                       error_string = " error=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(error_info) & """"

                   Finally
                       att = Nothing
                       node = Nothing
                       DOMDoc = Nothing
                   End Try
                   ' Reached for malformed XML or for targets not handled above; every "<a" in the
                   ' teaser gains the RedirectionLink id and any error attribute, and the result
                   ' is returned through the function name.
                   DisplayFormResponse = Teaser.Replace("<a", "<a id=""RedirectionLink""" & error_string)
               ElseIf (Teaser.IndexOf("<ektdesignpackage_view") > -1) Then
                   ' The designer package is first turned into a stylesheet, which is then applied
                   ' to the submitted XML.
                   Dim xslt As String = TransformXSLT(Teaser, EkFunctions.TellaraMapPath(Me.ApplicationPath & "ContentDesigner/unpackagePresentation.xslt"))
                   transform = XSLTransform(XmlData, xslt, False, False, Nothing, True, True)
                   Return transform
               ElseIf (Teaser.IndexOf("<xsl:stylesheet") > -1) Then
                   ' The teaser is itself the stylesheet for the submitted XML.
                   transform = TransformXsltPackage(XmlData, Teaser, False)
                   Return transform
               Else
                   ' Teasers with no recognised marker are returned unchanged.
                   Return Teaser
               End If
           Catch ex As Threading.ThreadAbortException
               Return ""
           Catch ex As Exception
               ' If ThrowException returns instead of throwing, the exception message becomes the
               ' returned markup.
               EkException.ThrowException(ex)
               Return (ex.Message)
           End Try

       End Function

#End Region

#Region "Content"

       Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal content_title As String, ByVal content_comment As String, ByVal ContentHtml As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal FolderID As String, ByVal GoLive As String, ByVal EndDate As String, ByVal MetaInfo As Object, ByVal ErrString As Object) As Long

           ' Defaults: ContentID 0, XmlID -1, TemplateID 0.
           Return AddContent(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, 0, -1, 0)
       End Function

       Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal content_title As String, ByVal content_comment As String, ByVal ContentHtml As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal FolderID As String, ByVal GoLive As String, ByVal EndDate As String, ByVal MetaInfo As Object, ByVal ErrString As Object, ByVal ContentID As Long) As Long

           ' Defaults XmlID to -1 and TemplateID to 0 for the given ContentID.
           Return AddContent(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, ContentID, -1, 0)

       End Function

       Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal content_title As String, ByVal content_comment As String, ByVal ContentHtml As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal FolderID As String, ByVal GoLive As String, ByVal EndDate As String, ByVal MetaInfo As Object, ByVal ErrString As Object, ByVal XmlID As Long, ByVal TemplateID As Long) As Long

           ' Passes ContentID 0 with the given XML configuration and template.
           Return AddContent(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, 0, XmlID, TemplateID)

       End Function
       ''' <summary>
       ''' Logs in with the supplied credentials only when the instance has no current user, adds
       ''' the content, and returns the new content id from the content API.
       ''' </summary>
       Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal content_title As String, ByVal content_comment As String, ByVal ContentHtml As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal FolderID As String, ByVal GoLive As String, ByVal EndDate As String, ByVal MetaInfo As Object, ByVal ErrString As Object, ByVal ContentID As Long, ByVal XmlID As Long, ByVal TemplateID As Long) As Long
           Dim ContentTeaser As String = ""
           Dim ContentUser As User.EkUser
           Dim user_info As New Collections.Hashtable

           Dim contentId_ As Long = 0
           Dim bLoginUser As Boolean = False
           Try
               ContentUser = Me.EkUserRef
               ErrString = ""
               ' The teaser stored with the content is the HTML with its markup removed.
               ContentTeaser = EkFunctions.RemoveHTML(ContentHtml)
               'User staff
               If (Me.UserId = 0) Then
                   ' Without a valid HTTP context no login is attempted, user_info stays empty and
                   ' UserId remains 0.
                   If EkFunctions.IsContextValid Then
                       user_info = ContentUser.logInUser(UserName, Password, HttpContext.Current.Request.ServerVariables("SERVER_NAME"), Domain, Me.AuthProtocol)
                   End If
                   If user_info.Count > 0 Then
                       Me.UserId = Convert.ToInt64(user_info.Item("UserID"))
                       ' The cookie site is the site path and the login number joined by a comma,
                       ' for example "/cms/,7".
                       Me.CookieSite = Me.SitePath & "," & user_info.Item("LoginNumber")
                   End If
                   ' Set even when the login returned nothing, so the cleanup below always runs
                   ' after an attempted login.
                   bLoginUser = True
               End If
               'add the content and retrieve the content_id
               contentId_ = Me.EkContentRef.AddContent(UserName, Password, Domain, Me.AuthProtocol, _
                   content_title, content_comment, ContentHtml, ContentTeaser, SummaryHTML, ContentLanguage, _
                   CLng(FolderID), GoLive, EndDate, MetaInfo, ContentID, XmlID, TemplateID)
           Catch ex As Exception
               ' The original exception is replaced by a new one carrying only its message plus a
               ' method tag, so its type and stack are not kept.
               Throw New Exception(ex.Message & "[ApplicationAPI->AddContent]")
           Finally
               'cleanup
               If bLoginUser Then
                   ' Resetting the user fields keeps later calls on this instance from running as
                   ' the temporarily logged-in user.
                   Me.UserId = 0
                   Me.CookieSite = ""
                   Me.RequestInformationRef.UserId = 0
               End If
           End Try
           Return (contentId_)
       End Function
       Public Sub AddTaxonomyItem(ByVal request As TaxonomyContentRequest)
           Try
               ' Errors are rethrown with the message and a method tag, in the same way as
               ' AddContent.
               Me.EkContentRef.AddTaxonomyItem(request)
           Catch ex As Exception
               Throw New Exception(ex.Message & "[ApplicationAPI->AddTaxonomyItem]")
           Finally
           End Try
       End Sub
#End Region


#Region "Menu"
       ''' <summary>
       ''' Returns the addMenuItem calls for one menu and its submenus. Menu_ID is the suffix of the
       ''' client variable, so Menu_ID "1" fills Menu1. Declarations for nested Menu objects are
       ''' collected separately in VarDeclare.
       ''' </summary>
       Public Function AddSubMenu(ByVal Menu_ID As Object, ByVal MenuID As Object, ByVal SubMenu As Object, ByRef VarDeclare As Object, ByVal bLoggedin As Object) As String
           Dim strReturn As String = ""
           Dim tempHref As String
           Dim strError As String = ""
           Dim strAccess As Object
           Dim cDataItem As Collection
           Dim cData As Collection
           Dim strLink As String
           Dim addContentScript As String
           Dim editMenuScript As String
           Dim bPopup As Boolean
           Dim i As Integer = 1
           cData = SubMenu("Items")
           ' The folder's menu permissions decide whether edit entries are added; when that
           ' collection is empty, the caller's bLoggedin is kept.
           strAccess = Me.EkContentRef.MenuPermissions(SubMenu("FolderID"))
           If (strError <> "") Then
               Throw New Exception(strError)
           End If
           If (strAccess.count) Then
               bLoggedin = strAccess("IsAllowed")
           End If
           ' Items are numbered by counter i, which advances only for submenus. With Menu_ID "1",
           ' the first two submenus become Menu1_1 and Menu1_2, and a submenu inside Menu1_1
           ' becomes Menu1_1_1.
           If (cData.Count > 0) Then
               For Each cDataItem In cData
                   bPopup = False
                   If (cDataItem("ItemType") = "4") Then
                       ' Each new declaration is put in front of those already collected, and the
                       ' title is JavaScript-string encoded.
                       VarDeclare = "window.Menu" & Menu_ID & "_" & i & " = new Menu(""" & HttpUtility.JavaScriptStringEncode(CStr(cDataItem("ItemTitle"))) & """);" & vbCrLf & VarDeclare & vbCrLf
                       ' The child's items are emitted before the call that attaches it to its
                       ' parent, and the child inherits the current permission flag unless its own
                       ' folder supplies one.
                       strReturn &= AddSubMenu(Menu_ID & "_" & i, cDataItem("ItemID"), cDataItem("Menu"), VarDeclare, bLoggedin)
                       strReturn = strReturn & "Menu" & Menu_ID & "." & "addMenuItem" & "(" & "Menu" & Menu_ID & "_" & i & ");" & vbCrLf
                       i = i + 1
                   Else
                       strLink = cDataItem("ItemLink")
                       If (cDataItem("ItemType") = "5") Then
                           bPopup = True
                       End If
                       If (cDataItem("ItemType") = "2" AndAlso cDataItem("ContentType") = "hyperlinks") Then
                           bPopup = True
                       End If
                       If (bPopup AndAlso (InStr(1, strLink, "://") = 0)) Then
                           strLink = "http://" & strLink
                       End If
                       ' The target picks the client action: popup opens a window, parent and top
                       ' navigate those frames, and anything else navigates the current window.
                       ' The link is encoded for the single-quoted string, then the whole action
                       ' is encoded for the double-quoted argument.
                       If (cDataItem("ItemTarget") = "popup") Then
                           strReturn = strReturn & "Menu" & Menu_ID & ".addMenuItem(""" & HttpUtility.JavaScriptStringEncode(CStr(cDataItem("ItemTitle"))) & """,""" & HttpUtility.JavaScriptStringEncode("window.open('" & HttpUtility.JavaScriptStringEncode(strLink) & "')") & """);" & vbCrLf
                       Else
                           If (cDataItem("ItemTarget") = "parent") Then
                               strReturn = strReturn & "Menu" & Menu_ID & ".addMenuItem(""" & HttpUtility.JavaScriptStringEncode(CStr(cDataItem("ItemTitle"))) & """,""" & HttpUtility.JavaScriptStringEncode("parent.window.location='" & HttpUtility.JavaScriptStringEncode(strLink) & "'") & """);" & vbCrLf
                           ElseIf (cDataItem("ItemTarget") = "top") Then
                               strReturn = strReturn & "Menu" & Menu_ID & ".addMenuItem(""" & HttpUtility.JavaScriptStringEncode(CStr(cDataItem("ItemTitle"))) & """,""" & HttpUtility.JavaScriptStringEncode("top.window.location='" & HttpUtility.JavaScriptStringEncode(strLink) & "'") & """);" & vbCrLf
                           Else
                               strReturn = strReturn & "Menu" & Menu_ID & ".addMenuItem(""" & HttpUtility.JavaScriptStringEncode(CStr(cDataItem("ItemTitle"))) & """,""" & HttpUtility.JavaScriptStringEncode("location='" & HttpUtility.JavaScriptStringEncode(strLink) & "'") & """);" & vbCrLf
                           End If
                       End If
                   End If
               Next
           Else
               ' A menu with no items still gets one blank entry.
               strReturn = strReturn & "Menu" & Menu_ID & ".addMenuItem(""" & "" & """,""" & """);" & vbCrLf
           End If
           ' The Add Content and Edit Menu entries appear only when permitted and not in preview.
           ' Both open a 900 by 600 popup keyed by the menu id and the menu's folder.
           If (bLoggedin And Not CmsPreview) Then
               tempHref = AppPath & "collectiontree.aspx?action=AddLink&addto=menu&noworkarea=1&nid=" & MenuID & "&folderid=" & SubMenu("FolderID")
               addContentScript = "ecmPopUpWindow('" & tempHref & "', 'Admin400', 900, 600, 1, 1);"
               tempHref = AppPath & "workarea.aspx?page=collections.aspx&action=ViewMenu&nid=" & MenuID & "&folderid=" & SubMenu("FolderID")
               editMenuScript = "ecmPopUpWindow('" & tempHref & "', 'Admin400', 900, 600, 1, 1);"
               strReturn &= "Menu" & Menu_ID & ".addMenuItem(" & """" & "<img align='absmiddle' src='" & AppImgPath & "btn_add_item.gif'> Add Content"",""" & addContentScript & """);" & vbCrLf
               strReturn &= "Menu" & Menu_ID & ".addMenuItem(" & """" & "<img align='absmiddle' src='" & AppImgPath & "icon_edit.gif'> Edit Menu"",""" & editMenuScript & """);" & vbCrLf
           End If
           AddSubMenu = strReturn
       End Function

#End Region

End Class
