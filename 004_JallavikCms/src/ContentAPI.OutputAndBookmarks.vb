' Renders content items for page output and builds per-user bookmark XML. FormatOutput,
' WrapAjaxToolBar and GetDmsContextMenuHTML each turn a single content item into text or HTML: an
' indexed format string, a late-bound toolbar wrapper, or a DMS icon-and-link block.
' GetBookmarkString calls GetBookmarkXml, which loads a taxonomy or directory node under the
' user's own path, wraps its XML in a result element and writes the nodeid, path, xml and prefix
' entries back into the shared CustomAttributeList. GetBookmarkString only reads the prefix after
' that call, then either transforms the XML with an XSLT or returns it raw.
Imports System.Collections.Specialized
Imports System.Data.OracleClient
Imports System.Globalization
Imports System.Text
Imports System.Web
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Settings.SiteX
Imports Jallavik.Cms.ToolBar
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.XmlConfig

Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Fills the caller's composite format string with item fields, and the field positions depend
    ''' on Type. For "listsummary" and "collection", index 5 is Id, 7 is Title and 23 is
    ''' ImageThumbnail. For "metadatalist" and "contentlist" everything shifts down two, so Id is 3
    ''' and Title is 5. For "directory" Id is 4. For example, "{5}: {7}" gives "Id: Title" under
    ''' listsummary, but "Title: Teaser" under contentlist. A placeholder past the last argument
    ''' raises a FormatException.
    ''' </summary>
    Public Function FormatOutput(ByVal Formatter As String, ByVal Type As String, ByVal Data As ContentBase) As String
        ' The comparison ignores case. A Nothing Type throws here, before any branch is tried.
        Select Case Type.ToLower
            Case "listsummary"
                Return String.Format(Formatter, "", "", "", "", "", Data.Id, Data.Language, _
                    Data.Title, Data.ContentType.ToString(), Data.Teaser, Data.Html, Data.QuickLink, Data.HyperLink, "", "", _
                    EkFunctions.GetItemStatusEnum(Data.ContentStatus), Data.FolderId, Data.LastEditorLname, Data.LastEditorFname, Data.DisplayDateCreated, Data.DisplayDateModified, Data.Comment, Data.Image, Data.ImageThumbnail)
            Case "collection"
                Return String.Format(Formatter, "", "", "", "", "", Data.Id, Data.Language, _
                    Data.Title, Data.ContentType.ToString(), Data.Teaser, Data.Html, Data.QuickLink, Data.HyperLink, "", "", _
                    EkFunctions.GetItemStatusEnum(Data.ContentStatus), Data.FolderId, Data.LastEditorLname, Data.LastEditorFname, Data.DisplayDateCreated, Data.DisplayDateModified, Data.Comment, Data.Image, Data.ImageThumbnail)
            Case "metadatalist"
                Return String.Format(Formatter, "", "", "", Data.Id, Data.Language, _
                    Data.Title, Data.ContentType.ToString(), Data.Teaser, Data.Html, Data.QuickLink, Data.HyperLink, "", "", _
                    EkFunctions.GetItemStatusEnum(Data.ContentStatus), Data.FolderId, Data.LastEditorLname, Data.LastEditorFname, Data.DisplayDateCreated, Data.DisplayDateModified, Data.Comment, Data.Image, Data.ImageThumbnail)
            Case "contentlist"
                Return String.Format(Formatter, "", "", "", Data.Id, Data.Language, _
                    Data.Title, Data.ContentType.ToString(), Data.Teaser, Data.Html, Data.QuickLink, Data.HyperLink, "", "", _
                    EkFunctions.GetItemStatusEnum(Data.ContentStatus), Data.FolderId, Data.LastEditorLname, Data.LastEditorFname, Data.DisplayDateCreated, Data.DisplayDateModified, Data.Comment, Data.Image, Data.ImageThumbnail)
            Case "directory"
                Return String.Format(Formatter, "", "", "", "", Data.Id, Data.Language, _
                    Data.Title, Data.ContentType.ToString(), Data.Teaser, Data.Html, Data.QuickLink, Data.HyperLink, "", "", _
                    EkFunctions.GetItemStatusEnum(Data.ContentStatus), Data.FolderId, Data.LastEditorLname, Data.LastEditorFname, Data.DisplayDateCreated, Data.DisplayDateModified, Data.Comment, Data.Image, Data.ImageThumbnail)
            ' Any unrecognised Type produces an empty string rather than an error.
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Adds in necessary js to make the content item instantiate the toolbar on activation
    ''' </summary>
    ''' <remarks>
    ''' Adds the necessary code into the existing html during content output transform
    ''' </remarks>
    Public Function WrapAjaxToolBar(ByVal Html As String, ByVal Data As ContentBase, ByVal ClientParam As String) As String
        ' Starts with the unmodified HTML, so it is returned unchanged in preview mode, for
        ' anonymous users, or when anything below throws.
        Dim strValue As String = Html
        ' Declared as Object, so every member below is resolved late at run time against whatever
        ' CreateToolbarObj returns.
        Dim tb As Object

        Try
            If Not (RequestInformationRef.PreviewMode) Then
                If (RequestInformationRef.UserId > 0) Then
                    ' Only a logged-in user (UserId above zero) outside preview mode gets the
                    ' toolbar wrapper.
                    tb = CreateToolbarObj()
                    tb.SetMenuGuid = "AjaxToolBar"
                    tb.SetClientControlParam = ClientParam
                    ' The existing HTML becomes the toolbar's menu content, so the rendered
                    ' toolbar output replaces Html rather than being appended to it.
                    tb.MenuContent.Append(strValue.ToString)
                    tb.ObjectInformation.ObjectTitle = Data.Title
                    tb.ObjectInformation.FolderId = Data.FolderId
                    tb.ObjectInformation.ObjectType = Data.ContentType
                    tb.ObjectInformation.ObjectId = Data.Id
                    tb.ObjectInformation.ObjectStatus = Data.ContentStatus
                    tb.ObjectInformation.ObjectLanguage = Data.Language
                    tb.DisplayType.DisplayType = tb.DisplayType.Content
                    ' The item is flagged as XML content when it belongs to an XML collection or
                    ' carries its own package display XSLT. Uses the non-short-circuit Or, so both
                    ' conditions are always evaluated.
                    If ((Data.XMLCollectionID > 0) Or (Data.PackageDisplayXslt <> "")) Then
                        tb.ObjectInformation.XMLContent = True
                    End If
                    strValue = tb.Render().ToString()
                End If
            End If
        Catch ex As Exception
        End Try

        Return strValue
    End Function

    Public Shared Function StripHTML(ByVal strText As String) As String
        Return EkFunctions.StripHTML(strText)
    End Function

    ''' <summary>
    ''' Produces the DMS related customizations to a WCT context menu, this content will be passed to the WebMenu.dll
    ''' or the TellaraToolBar control in the WCT team contributor menu, return a string for now.
    ''' </summary>
    Function GetDmsContextMenuHTML(ByVal contentid As Long, _
                                  ByVal contentlang As Long, _
                                  ByVal contenttype As Long, _
                                  ByVal contentsubtype As Long, _
                                  ByVal contenttitle As String, _
                                  ByVal contentalt As String, _
                                  ByVal viewurl As String, _
                                  ByVal assetfilename As String, _
                                  ByVal assetimageurl As String) As String
        Dim html As New StringBuilder()
        ' A fresh GUID per call keeps the element ids unique, even when the same content id and
        ' language are rendered twice on one page.
        Dim guid As String = System.Guid.NewGuid().ToString()
        Dim stat As String = ""

        stat = GetContentStatusById(contentid)

        ' Content type 7 takes a simplified path. It has no wrapper div, paragraph or hidden info
        ' field, only optional anchors around the icon and title.
        If contenttype <> 7 Then
            Dim folderid As Long = 0
            ' Concatenates without separators. Content id 42, language 1033 and GUID g give
            ' "421033g", which suffixes every element id in the wrapper.
            Dim idString As String = (contentid & contentlang & guid)

            ' dmsWrapper
            folderid = GetFolderIdForContentId(contentid)

            html.Append("<div class=""jallavik dmsWrapper"" id=""dmsWrapper" & idString & """>")
            ' dmsItemWrapper
            html.Append("<p class=""dmsItemWrapper"" id=""dmsItemWrapper" & idString & """ ")
            html.Append("title=""View DMS Menu"" style=""overflow:visible;"">")
            ' dmsContentInfo
            html.Append("<input type=""hidden"" value='{""id"":" & contentid & ",")
            html.Append("""parentId"":" & folderid & ",")
            html.Append("""languageId"":" & contentlang & ",")
            html.Append("""guid"":""" & guid & """,")
            html.Append("""communityDocumentsMenu"":"""",")
            html.Append("""contentType"":" & contenttype & ",")
            html.Append("""status"":""" & stat & """,")
            html.Append("""dmsSubtype"":""""}' ")
            html.Append("id=""dmsContentInfo" & idString & """ />")
        Else
            ' For type 7, the icon is wrapped in a link only when a view URL exists. The matching
            ' close appears after the image.
            If (viewurl <> "") Then
                html.Append("<a href=""")
                html.Append(HttpUtility.HtmlEncode(viewurl))
                html.Append(""">")
            End If
        End If

        ' dmsFileTypeIcon (img)
        html.Append("<img src=""")
        ' Chooses the icon source. Type 1 picks by subtype, type 2 has a fixed icon, and the other
        ' cases also add border and alt attributes carrying the asset file name. Type 1 with
        ' subtype 8 skips this branch and also fails every later test, so it ends in the Else
        ' branch and uses assetimageurl as the source.
        If (contenttype = 1) And contentsubtype <> 8 Then
            ' AppPath is prefixed so the icon paths resolve relative to the application root.
            html.Append(Me.AppPath)
            If (contentsubtype = 2) Then
                html.Append("images/ui/icons/calendar.png")
            ElseIf (contentsubtype = 1) Or (contentsubtype = 3) Then
                html.Append("images/ui/icons/layout.png")
            Else
                html.Append("images/ui/icons/contentHTML.png")
            End If
        ElseIf (contenttype = 2) Then
            html.Append(Me.AppPath)
            html.Append("images/ui/icons/contentForm.png")
        ElseIf (contenttype = 1111) Then
            html.Append(Me.AppPath)
            html.Append("images/ui/icons/asteriskOrange.png"" border=""0""  alt=""")
            html.Append(HttpUtility.HtmlEncode(assetfilename))
        ElseIf (contenttype = 1112) Then
            html.Append(Me.AppPath)
            html.Append("images/ui/icons/tree/folderBlog.png"" border=""0""  alt=""")
            html.Append(HttpUtility.HtmlEncode(assetfilename))
        ElseIf (contenttype = 3333) Then
            html.Append(Me.AppPath)
            html.Append("images/ui/icons/brick.png"" border=""0"" alt=""")
            html.Append(HttpUtility.HtmlEncode(assetfilename))
        ElseIf (contenttype = 3) OrElse (contenttype = 4) OrElse (contenttype = 12) OrElse ((contenttype >= 1100) AndAlso (contenttype < 2099) AndAlso (contenttype <> 3333) AndAlso (contenttype <> 1111) AndAlso (contenttype <> 1112)) Then
            html.Append(Me.AppPath)
            html.Append("images/ui/icons/contentArchived.png"" border=""0"" alt=""")
            html.Append(HttpUtility.HtmlEncode(assetfilename))
        ElseIf (assetimageurl = "") And (contenttype <> 1) And (contenttype <> 2) And (contenttype <> 1111) And (contenttype <> 1112) And (contenttype <> 3333) Then
            html.Append(Me.AppPath)
            html.Append("images/ui/icons/image.png"" border=""0""  alt=""")
            html.Append(HttpUtility.HtmlEncode(assetfilename))
        Else
            html.Append(HttpUtility.HtmlEncode(assetimageurl))
            html.Append(""" border=""0""  alt=""")
            html.Append(HttpUtility.HtmlEncode(assetfilename))
        End If

        ' Closes whichever attribute was left open above: the src for types 1 and 2, or the alt
        ' for every other branch.
        html.Append("""></img>")

        ' dmsViewProps
        If contenttype <> 7 Then
            html.Append("<a id=""dmsViewItemAnchor")
            html.Append(contentid)
            html.Append(contentlang)
            html.Append(guid)
            html.Append(""" class=""dmsViewItemAnchor"" onclick=""event.cancelBubble=true;"" href=""")
            html.Append(HttpUtility.HtmlEncode(viewurl))
            html.Append(""" title=""")
            html.Append(HttpUtility.HtmlEncode(contentalt))
            html.Append(""">")
        Else
            ' For type 7 with a URL, this closes the icon's anchor and opens a second one around
            ' the title. Without a URL, only a space separates the icon from the title.
            If (viewurl <> "") Then
                html.Append("</a>&nbsp;<a href=""")
                html.Append(HttpUtility.HtmlEncode(viewurl))
                html.Append(""">")
            Else
                html.Append("&nbsp;")
            End If
        End If

        'dmsItemName
        html.Append(HttpUtility.HtmlEncode(contenttitle))

        ' Closes the anchor, paragraph and div opened for non-type-7 items. For type 7, only the
        ' title anchor needs closing, and only if one was opened.
        If contenttype <> 7 Then
            html.Append("</a></p></div>")
        Else
            If (viewurl <> "") Then
                html.Append("</a>")
            End If
        End If

        Return (html.ToString())
    End Function

    ''' <summary>
    ''' Retrieves the data for each bookmark based on the current user.
    ''' </summary>
    ''' <param name="UserID">Current User</param>
    ''' <param name="ShowMode">Filters the xml returned</param>
    ''' <remarks>Each content item in the result set is filtered based on it's temporary status. </remarks>
    Function GetBookmarkString(ByVal userID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim xmlResult As New StringBuilder
        Dim tempPrefix As String = ""
        Dim xsltToUse As String
        Dim Html As String

        ' "remove" mode skips loading bookmarks, so the XML stays empty. In that case
        ' GetBookmarkXml does not set the prefix, and only a caller-supplied prefix is seen.
        Select Case ShowMode.ToLower
            Case "remove"
            Case Else
                xmlResult.Append(GetBookmarkXml(userID, urlparams, CustomParams))
        End Select
        ' The prefix is read after GetBookmarkXml has stored "Taxonomy" or "Directory" in
        ' CustomParams. Moving this above the load would lose it.
        If CustomParams.GetItemByName("prefix").DoesAtrributeExist Then
            tempPrefix = CType(CustomParams.GetItemByName("prefix").Value, String)
        End If
        If CustomParams.GetItemByName("xslt").DoesAtrributeExist Then
            xsltToUse = CType(CustomParams.GetItemByName("xslt").Value, String)
            ' The three named views are mapped through BookmarkXSLT to a concrete stylesheet for
            ' this user, control and prefix. Any other value is passed to the transform as given.
            If (xsltToUse.ToLower() = "explorer" Or xsltToUse.ToLower() = "flat list" Or xsltToUse.ToLower() = "workarea") Then
                'the custom attributes collection has the common xslt file names
                xsltToUse = BookmarkXSLT(userID, scUniqueID, xsltToUse, tempPrefix)
            End If
            Html = TransformXsltPackage(xmlResult.ToString(), xsltToUse, False)
            'update the xslt name in the custom params collection
            If CustomParams.GetItemByName("xsl").DoesAtrributeExist = False Then
                CustomParams.Add("xsl")
            End If
            CustomParams.GetItemByName("xsl").Value = xsltToUse
        Else
            'if no xslt sent in then just return the xml
            Html = xmlResult.ToString()
        End If

        Return Html
    End Function

    ''' <summary>
    ''' Retrieves the bookmark xml for a user
    ''' </summary>
    ''' <param name="urlparams">provides a mechanism to append parameters to the end of ecm.aspx?ContentID=number (which is the base 
    ''' path for rendering content in the explorer, collection and collection list transforms.</param>
    ''' <returns>String</returns>
    Function GetBookmarkXml(ByVal userID As Long, ByVal urlparams As NameValueCollection, ByRef customparams As CustomAttributeList) As String
        ' Defaults to "Taxonomy". Only the friends branch switches to "Directory", and the
        ' element-name rewrites in the Finally block depend on this value.
        Dim bookmark As String = ""
        Dim prefix As String = "Taxonomy"
        Dim xmlResult As New StringBuilder
        Dim tempTax As TaxonomyData = New TaxonomyData
        Dim tempTaxId As Integer = 0
        Dim controlType As String = ""
        Dim taxItemType As Integer = 0
        xmlResult.Append("<result>").Append(Environment.NewLine)
        ' Writes the current session's user id, not the userID argument whose bookmarks are being
        ' loaded.
        xmlResult.Append(" <userid>").Append(Me.UserId).Append("</userid>").Append(Environment.NewLine)
        If customparams.GetItemByName("controltype").DoesAtrributeExist Then
            controlType = CType(customparams.GetItemByName("controltype").Value, String)
        End If
        If customparams.GetItemByName("objecttype").DoesAtrributeExist Then
            taxItemType = CType(customparams.GetItemByName("objecttype").Value, Integer)
        End If
        ' Edit access requires a logged-in user who either owns these bookmarks or is an admin.
        ' The non-short-circuit Or still calls IsAdmin when the ids match.
        If Me.UserId > 0 AndAlso (Me.UserId = userID Or IsAdmin()) Then
            xmlResult.Append(" <editaccess>true</editaccess>").Append(Environment.NewLine)
        Else
            xmlResult.Append(" <editaccess>false</editaccess>").Append(Environment.NewLine)
        End If
        Try
            Dim FullPath As String = ""
            Dim dirXml As String = ""
            ' Each user's bookmarks live under a root named by their id, for example "\15" for
            ' user 15. Branches below append a sub-node to this root.
            Dim tempPath As String = "\" & userID.ToString
            'get the partition (tax(1)/dir(2)/favorites(0)) that we are looking in
            Select Case controlType
                ' Friends are stored as a user directory under "\<userID>\Friends" and are loaded
                ' with LoadDirectory at depth 1, page 1. The object type is forced to 2.
                Case "friends"
                    Dim tempDirUser As Jallavik.Cms.DirectoryAdvancedUserData
                    tempDirUser = New DirectoryAdvancedUserData
                    prefix = "Directory"
                    tempPath = tempPath & "\Friends"
                    taxItemType = 2
                    ' A caller-supplied nodeid wins. Otherwise the id is looked up by path and
                    ' stored back, so later calls on the same collection reuse it.
                    If customparams.GetItemByName("nodeid").DoesAtrributeExist Then
                        tempTaxId = CInt(customparams.GetItemByName("nodeid").Value)
                    Else
                        tempTaxId = CInt(Me.GetTaxonomyIdByPath(tempPath))
                        customparams.Add("nodeid")
                        customparams.GetItemByName("nodeid").Value = tempTaxId
                    End If
                    ' A zero or negative id skips loading. Path, XML and id then come from the
                    ' freshly constructed default object.
                    If tempTaxId > 0 Then
                        Dim userdirrequest As DirectoryUserRequest = New DirectoryUserRequest()
                        userdirrequest.CurrentPage = 1
                        userdirrequest.GetItems = True
                        userdirrequest.GetCount = True
                        userdirrequest.DirectoryId = CLng(tempTaxId)
                        userdirrequest.Depth = 1
                        userdirrequest.DirectoryLanguage = RequestInformationRef.ContentLanguage
                        tempDirUser = EkContentRef.LoadDirectory(userdirrequest)
                    End If
                    FullPath = tempDirUser.DirectoryPath
                    dirXml = tempDirUser.ToString
                    tempTaxId = CInt(tempDirUser.DirectoryId)
                ' Favorites are loaded as a taxonomy under "\<userID>\Favorites" with item type
                ' forced to 0. Both items and counts are requested.
                Case "favorites" 'favorites is a directory type in tables, tree node with title of "favorites" under each directory
                    tempPath = tempPath & "\Favorites"
                    taxItemType = 0
                    If customparams.GetItemByName("nodeid").DoesAtrributeExist Then
                        tempTaxId = CInt(customparams.GetItemByName("nodeid").Value)
                    Else
                        tempTaxId = CInt(Me.GetTaxonomyIdByPath(tempPath))
                        customparams.Add("nodeid")
                        customparams.GetItemByName("nodeid").Value = tempTaxId
                    End If
                    If tempTaxId > 0 Then
                        Dim req As New TaxonomyRequest()
                        req.CurrentPage = 1
                        req.IncludeItems = True
                        req.ReadCount = True
                        req.TaxonomyId = tempTaxId
                        req.Depth = 1
                        req.TaxonomyItemType = taxItemType
                        req.TaxonomyLanguage = RequestInformationRef.ContentLanguage
                        req.IncludeItems = True 'need content as well as taxonomy for favorites
                        tempTax = (New ContentAPI()).LoadTaxonomy(req)
                    End If
                    FullPath = tempTax.TaxonomyPath
                    dirXml = tempTax.TaxonomyXml
                    tempTaxId = CInt(tempTax.TaxonomyId)
                ' Any other control type loads the user's root node itself, using the caller's
                ' "objecttype" value (0 when absent) as the item type.
                Case Else
                    If customparams.GetItemByName("nodeid").DoesAtrributeExist Then
                        tempTaxId = CInt(customparams.GetItemByName("nodeid").Value)
                    Else
                        tempTaxId = CInt(Me.GetTaxonomyIdByPath(tempPath))
                        customparams.Add("nodeid")
                        customparams.GetItemByName("nodeid").Value = tempTaxId
                    End If
                    If tempTaxId > 0 Then
                        Dim req As New TaxonomyRequest()
                        req.CurrentPage = 1
                        req.IncludeItems = True
                        req.ReadCount = True
                        req.TaxonomyId = tempTaxId
                        req.Depth = 1
                        req.TaxonomyItemType = taxItemType
                        req.TaxonomyLanguage = RequestInformationRef.ContentLanguage
                        req.IncludeItems = True 'need content as well as taxonomy for favorites
                        tempTax = (New ContentAPI()).LoadTaxonomy(req)
                    End If
                    FullPath = tempTax.TaxonomyPath
                    dirXml = tempTax.TaxonomyXml
                    tempTaxId = CInt(tempTax.TaxonomyId)
            End Select
            'Always add the nodeid and the path to the nodeid
            If customparams.GetItemByName("nodeid").DoesAtrributeExist = False Then
                customparams.Add("nodeid")
            End If
            customparams.GetItemByName("nodeid").Value = tempTaxId
            If customparams.GetItemByName("path").DoesAtrributeExist = False Then
                customparams.Add("path")
            End If
            ' Path is stored relative to the partition root. For user 15 in favorites, a full path
            ' of "\15\Favorites\News" becomes "\News", while the root itself or a missing path
            ' becomes "\".
            If FullPath Is Nothing OrElse FullPath.ToLower = tempPath.ToLower Then
                customparams.GetItemByName("path").Value = "\"
            Else
                customparams.GetItemByName("path").Value = Replace(FullPath, tempPath, "", 1, 1)
            End If
            ' The XML declaration is stripped so the node XML can be nested inside the result
            ' element.
            xmlResult.Append(dirXml.Replace("<?xml version=""1.0""?>", ""))

        Catch ex As Exception

        Finally
            ' Runs even after a swallowed exception, so callers always receive a closed result
            ' element and the xml and prefix entries.
            xmlResult.Append("</result>").Append(Environment.NewLine)
            bookmark = xmlResult.ToString
            'fix the path replace the userid's taxonomy path with a backslash path
            If bookmark.IndexOf("<" & prefix & "Path>\" & userID.ToString & "<") > -1 Then
                'special case where the path accidently went to the user's temporary folder
                bookmark = bookmark.Replace("<" & prefix & "Path>\" & userID.ToString & "<", "<" & prefix & "Path>\<")
            End If
            ' Strips the user's root from any remaining path element, so
            ' "<TaxonomyPath>\15\Favorites" becomes "<TaxonomyPath>\Favorites".
            If bookmark.IndexOf("<" & prefix & "Path>\" & userID.ToString) > -1 Then
                bookmark = bookmark.Replace("<" & prefix & "Path>\" & userID.ToString, "<" & prefix & "Path>")
            End If
            'add the persistent urls to the bookmark
            Dim pos As Integer = bookmark.IndexOf("<" & prefix & "Data>" & Environment.NewLine & "      <" & prefix & "Id>")
            Do While pos > -1
                Dim id As String = ""
                ' Extracts the text between the end of the marker and the next "<". Mid is
                ' 1-based, hence the +1. With the marker at index 100 and length L, the id starts
                ' at 1-based position 101+L, and its length is the next "<" index minus (100+L).
                id = Mid(bookmark, pos + 1 + ("<" & prefix & "Data>" & Environment.NewLine & "      <" & prefix & "Id>").Length(), bookmark.IndexOf("<", pos + ("<" & prefix & "Data>" & Environment.NewLine & "      <" & prefix & "Id>").Length()) - (pos + ("<" & prefix & "Data>" & Environment.NewLine & "      <" & prefix & "Id>").Length()))
                If EkFunctions.IsNumeric(id) Then
                    ' Inserts a PersistantURL built from the folder id and urlparams before only
                    ' the first matching Id. That breaks the marker for this node, so the next
                    ' search moves on to the next node.
                    bookmark = Replace(bookmark, "<" & prefix & "Data>" & Environment.NewLine & "      <" & prefix & "Id>", "<" & prefix & "Data>" & Environment.NewLine & "      <PersistantURL>" & geturlstring(New String() {"folder"}, New String() {id}, urlparams) & "</PersistantURL>" & Environment.NewLine & "      <" & prefix & "Id>", 1, 1)
                    pos = bookmark.IndexOf("<" & prefix & "Data>" & Environment.NewLine & "      <" & prefix & "Id>")
                Else
                    ' A non-numeric id stops the loop, leaving any later nodes without a
                    ' persistent URL.
                    pos = -1
                End If
            Loop
            If customparams.GetItemByName("xml").DoesAtrributeExist = False Then
                customparams.Add("xml")
            End If
            ' Publishes the final XML and prefix through the ByRef collection. GetBookmarkString
            ' relies on the prefix being set here.
            customparams.GetItemByName("xml").Value = bookmark
            If customparams.GetItemByName("prefix").DoesAtrributeExist = False Then
                customparams.Add("prefix")
            End If
            customparams.GetItemByName("prefix").Value = prefix
        End Try

        Return bookmark
    End Function

End Class
