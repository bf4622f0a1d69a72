' Part of the ApplicationAPI class that turns back-end searches and content lookups into HTML
' strings for pages. ecmXpathSearch asks the XML indexing reference for matches and renders them
' as a list of links. DisplayContent wraps a block of page HTML in an editing toolbar only when
' borders are on and the current user may edit the target. It gets permissions through the content
' and site references, builds its buttons from AppPath, AppImgPath and message lookups, and opens
' each toolbar table with ecmGetToolbarTable. showSummaryContent and showCollectionsContent are
' thin entry points that fix the display type.
Imports System.Web
Imports Jallavik.Cms.Common

Partial Public Class ApplicationAPI
    Inherits ApiSupport

#Region " XmlIndexConfig "
    ''' <summary>
    ''' Hands the ID straight to the XML indexing reference and returns its collection; ErrorString
    ''' is not written here, and any exception goes back to the caller.
    ''' </summary>
    Public Function GetXMLIndexConfig(ByVal XmlConfigID As Long, ByRef ErrorString As String) As Microsoft.VisualBasic.Collection
        Try
            Return EkXmlIndexingRef.GetXMLIndexConfig(XmlConfigID)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
#End Region

#Region " xpath search"

    ''' <summary>
    ''' Renders each hit as an anchor whose href and text are HTML-encoded from the ContentLinks and
    ''' ContentTitle entries. For two hits with ShowSummary false, the output is link, two breaks,
    ''' link, two breaks; with ShowSummary true, the ContentTeaser value goes in before a single
    ''' break. When the search returns nothing, label_NoResults is returned unchanged, so callers
    ''' can pass their own markup.
    ''' </summary>
    Public Function ecmXpathSearch(ByVal xpath As String, ByVal valuetype As String, ByVal rangetype As String, ByVal rangevalue1 As String, ByVal rangevalue2 As String, ByVal xml_config_id As Long, ByVal folderID As Long, ByVal recursive As Boolean, ByVal orderby As String, ByVal order As String, ByVal ShowSummary As Boolean, Optional ByVal label_NoResults As String = "<p>Your search did not match any documents.</p>") As String
        Dim results As New Microsoft.VisualBasic.Collection
        Dim result As New Microsoft.VisualBasic.Collection
        Try
            results = EkXmlIndexingRef.ecmXpathSearch(xpath, valuetype, rangetype, rangevalue1, rangevalue2, xml_config_id, folderID, recursive, orderby, order)
            Dim output As String = ""
            If results.Count <> 0 Then
                For Each result In results
                    output &= "<a href=""" & HttpUtility.HtmlAttributeEncode(Convert.ToString(result("ContentLinks"))) & """>" & HttpUtility.HtmlEncode(Convert.ToString(result("ContentTitle"))) & "</a>"
                    If ShowSummary = True Then
                        ' The teaser is appended as markup without encoding, unlike the link and
                        ' title above.
                        output &= result("ContentTeaser")
                    Else
                        output &= "<br>"
                    End If
                    output &= "<br>"
                Next
            Else
                output = label_NoResults
            End If
            ecmXpathSearch = output
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region " private methods for ecm "
    ''' <summary>
    ''' Calls LegacyMenuConfig late-bound through an Object variable and stores its return value in
    ''' the caller's collection through ByRef; the string result is always empty, so the useful
    ''' output is confObj.
    ''' </summary>
    Protected Function ecmMenuConfig(ByRef confObj As Microsoft.VisualBasic.Collection, ByVal CntID As Integer) As String
        Dim webMenu As Object = EkToolbarRef
        confObj = webMenu.LegacyMenuConfig(confObj, CntID)
        Return ""
    End Function

    ''' <summary>
    ''' Passes the menu collection and ID to the toolbar reference's LegacyMenu; the string result
    ''' is always empty.
    ''' </summary>
    Protected Function ecmMenu(ByVal id As Integer, ByVal path As String, ByVal mObj As Microsoft.VisualBasic.Collection) As String
        Dim mnu As Object = EkToolbarRef.LegacyMenu(mObj, id)
        Return ""
    End Function

    ''' <summary>
    ''' Returns only the opening table and row tags, leaving the row open, so the caller must append
    ''' its cells and close with &lt;/td&gt;&lt;/tr&gt;&lt;/table&gt;, as DisplayContent does twice.
    ''' MSIE is tested before Gecko, so a user agent containing both takes the first branch; with no
    ''' valid HTTP context the agent stays empty and the last branch is used.
    ''' </summary>
    Protected Function ecmGetToolbarTable(ByVal strBorderColor As String) As String
        Dim toolbarTbl As String
        Dim strUserAgent As String = ""
        If EkFunctions.IsContextValid() Then
            strUserAgent = HttpContext.Current.Request.ServerVariables("http_user_agent")
        End If

        If InStr(1, strUserAgent, "MSIE") <> 0 Then
            toolbarTbl = "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""1"" style=""border: thin ridge;"" bordercolor=""" & strBorderColor & """><tr border=""2"" bordercolor=""" & strBorderColor & """>"
        ElseIf InStr(1, strUserAgent, "Gecko") <> 0 Then 'firefox
            toolbarTbl = "<table width=""100%"" border=""1"" cellspacing=""1"" cellpadding=""1"" style=""border-style: thin ridge " & strBorderColor & ";border-width: medium;"" bordercolor=""" & strBorderColor & """><tr border=""1"" bordercolor=""" & strBorderColor & """>"
        Else 'unsure browser
            toolbarTbl = "<table width=""100%"" border=""2"" cellspacing=""1"" cellpadding=""1"" style=""border: thin ridge;"" bordercolor=""" & strBorderColor & """><tr border=""0"" bordercolor=""" & strBorderColor & """>"
        End If
        Return toolbarTbl
    End Function

    ''' <summary>
    ''' Forwards the folder path as the object for the summary display type; the ByRef on html
    ''' changes nothing, because DisplayContent takes it by value.
    ''' </summary>
    Protected Function showSummaryContent(ByRef html As String, ByVal fPath As String) As String
        showSummaryContent = DisplayContent(html, "summary", fPath)
    End Function

    Protected Function showCollectionsContent(ByRef html As String, ByVal id As Long) As String
        showCollectionsContent = DisplayContent(html, "collections", id)
    End Function

    ''' <summary>
    ''' Returns html unchanged unless GenerateBorder is true and the user can edit the target; in
    ''' that case it returns a button table followed by a second table that holds html. Obj is a
    ''' collection ID for collections and a folder path for summary and summaryrecursive. For
    ''' singlesummary, Obj is both resolved as a folder path and used as a content ID in the
    ''' properties link. Any other display type leaves canIEdit false and yields html as-is.
    ''' </summary>
    Public Function DisplayContent(ByVal html As String, ByVal DisplayType As String, ByVal Obj As Object) As String
        Dim fId As Integer
        Dim strViewPath As String = ""
        Dim strTitle As String = ""
        Dim canIEdit, canIAdd As Boolean
        Dim toolbarHtml As String
        Dim allow, cInfo As Object
        Dim strContent As String
        Dim permissions As Object
        Try
            'handles borders
            DisplayContent = ""
            strContent = ""
            ' With borders off, no permissions are looked up and html is returned directly.
            Dim bShow As Boolean = GenerateBorder()
            If bShow Then
                If Len(strContent) Then
                    DisplayContent = strContent
                    Exit Function
                End If
                canIEdit = False
                If DisplayType = "collections" Then
                    permissions = EkContentRef.CanIv2_0(CLng(Obj), "collections")
                    If strContent <> "" Then
                        DisplayContent = strContent
                        Exit Function
                    End If
                    canIEdit = permissions("CanIEditCollections")
                    permissions = Nothing
                    If canIEdit Then
                        ' strContent is passed to GetEcmCollectionByID; whenever it is non-empty
                        ' after a lookup, the method returns that text in place of any markup.
                        cInfo = EkContentRef.GetEcmCollectionByID(CLng(Obj), False, CmsPreview, strContent, False, False, False, "", "")
                        If strContent <> "" Then
                            DisplayContent = strContent
                            Exit Function
                        End If
                        ' Add rights come from the collection's folder, and they decide whether an
                        ' add button is offered below.
                        allow = EkSiteRef.GetPermissions(UserId, cInfo("FolderID"), 0, "folder")
                        canIAdd = allow("Add")
                        allow = Nothing
                        If strContent <> "" Then
                            DisplayContent = strContent
                            Exit Function
                        End If
                        strViewPath = AppPath & "workarea.aspx?page=collections.aspx&action=View&nid=" & CLng(Obj) & "&folderid=" & cInfo("FolderID") & "&LangType=" & ContentLanguage
                        strTitle = HttpUtility.HtmlAttributeEncode(Convert.ToString(cInfo("CollectionTitle")))
                    End If 'canIEdit
                ElseIf DisplayType = "summary" Or DisplayType = "summaryrecursive" Or DisplayType = "singlesummary" Then
                    ' The path resolves to its top folder ID, whose Edit and Add permissions
                    ' govern both the toolbar and the add button.
                    fId = EkContentRef.GetTopFolderIDFromFolderPath(Obj)
                    If strContent <> "" Then
                        DisplayContent = strContent
                        Exit Function
                    End If
                    allow = EkSiteRef.GetPermissions(UserId, fId, 0, "folder")
                    If strContent <> "" Then
                        DisplayContent = strContent
                        Exit Function
                    End If
                    canIEdit = allow("Edit")
                    canIAdd = allow("Add")
                    allow = Nothing
                    If canIEdit Then
                        strViewPath = AppPath & "workarea.aspx?page=content.aspx&action=ViewContentByCategory&id=" & fId & "&LangType=" & ContentLanguage
                        strTitle = HttpUtility.HtmlAttributeEncode(Convert.ToString(Obj))
                    End If 'canIEdit
                End If
                ' The popup script is written straight to the response, so it reaches the page
                ' ahead of the returned string; it is written even when the user cannot edit.
                If EkFunctions.IsContextValid() Then
                    HttpContext.Current.Response.Write(ecmGetPopupScript())
                End If
                If canIEdit Then ' copy for buttons
                    Dim AddButton As String
                    ' For summary, the add button opens the editor for folder fId; for
                    ' summaryrecursive, it opens a folder tree instead. Both then get a properties
                    ' button pointing at strViewPath.
                    If DisplayType = "summary" Or DisplayType = "summaryrecursive" Then ' a summary
                        AddButton = ""
                        If canIAdd Then ' add a content block to this summary folder 
                            If DisplayType = "summary" Then
                                AddButton = ("<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & AppPath & "editarea.aspx?id=" & fId & "&type=add&pullapproval=', 'Add', 900, 580, 1, 1);return false;""><img src=""" & AppImgPath & "btn_add_item.gif?id=" & fId & """ alt=""" & m_refMsg.GetMessage("add content page title") & """ title=""" & m_refMsg.GetMessage("add content page title") & """ border=""0""></a> ")
                            Else ' summaryrecursive
                                AddButton = ("<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & AppPath & "listsummarytree.aspx?folderId=" & fId & "', 'Add', 900, 580, 1, 1);return false;""><img src=""" & AppImgPath & "btn_add_item.gif?id=" & fId & """ alt=""" & m_refMsg.GetMessage("add content page title") & """ title=""" & m_refMsg.GetMessage("add content page title") & """ border=""0""></a> ")
                            End If
                        End If
                        AddButton &= (" <a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & strViewPath & "', 'Admin', 900, 600, 1, 1);""><img src=""" & AppImgPath & "icon_properties.gif?id=" & fId & """ alt=""" & strTitle & """ title=""" & strTitle & """ border=""0""></a> ")
                    ElseIf DisplayType = "singlesummary" Then
                        ' For singlesummary, strViewPath is replaced with a content view link
                        ' built from Obj, and the properties icon gets fixed alt text.
                        strViewPath = AppPath & "workarea.aspx?page=content.aspx&action=View&id=" & CStr(Obj)
                        AddButton = ("<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & strViewPath & "', 'Admin', 900, 600, 1, 1);""><img src=""" & AppImgPath & "icon_properties.gif?id=" & fId & """ alt=""Properties"" title=""Properties"" border=""0""></a> ")
                    Else ' collections
                        AddButton = ""
                        If canIAdd Then ' add link to the collection
                            ' A second lookup with different flags supplies Recursive and
                            ' ChildFoldersExist. A recursive collection whose folder has children
                            ' gets the collection tree picker; otherwise the editor opens on the
                            ' collection's folder with the collection ID passed as mycollection.
                            cInfo = EkContentRef.GetEcmCollectionByID(CLng(Obj), False, CmsPreview, strContent, True, False, True, "", "")
                            If cInfo("Recursive") = 1 And cInfo("ChildFoldersExist") Then
                                AddButton = "<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & AppPath & "collectiontree.aspx?action=AddLink&noworkarea=1&folderid=" & cInfo("FolderID") & "&nid=" & CLng(Obj) & "" & "" & "', 'Add', 900, 580, 1, 1);return false;""><img src=""" & AppImgPath & "btn_add_item.gif?id=" & cInfo("FolderID") & """ alt=""" & m_refMsg.GetMessage("add content page title") & """ title=""" & m_refMsg.GetMessage("add content page title") & """ border=""0""></a>"
                            Else
                                AddButton = "<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & AppPath & "editarea.aspx?type=add&id=" & cInfo("FolderID") & "&mycollection=" & CLng(Obj) & "" & "" & "', 'Add', 900, 580, 1, 1);return false;""><img src=""" & AppImgPath & "btn_add_item.gif?id=" & CLng(Obj) & """ alt=""" & m_refMsg.GetMessage("add content page title") & """ title=""" & m_refMsg.GetMessage("add content page title") & """ border=""0""></a>"
                            End If
                            cInfo = Nothing
                        End If 'canIAdd
                        AddButton &= " <a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & strViewPath & "', 'Admin', 900, 600, 1, 1);""><img src=""" & AppImgPath & "icon_properties.gif?id=" & CStr(Obj) & """ alt=""" & strTitle & """ title=""" & strTitle & """ border=""0""></a> "
                    End If ' END: copy for buttons
                    ' The same opening markup serves both tables: the first holds the add,
                    ' properties, workarea and logout buttons, and the second wraps html.
                    toolbarHtml = ecmGetToolbarTable("GREEN")
                    DisplayContent &= toolbarHtml ' editable, so add toolbar
                    DisplayContent &= "<td style=""background-color: #ffffff;"">"
                    DisplayContent &= AddButton
                    DisplayContent &= "<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & AppPath & "workarea.aspx', 'Admin400', 900, 600, 1, 1);return false;""><img src=""" & AppImgPath & "icon_workarea.gif?id=" & RandomNumber(2001) & """ alt=""" & m_refMsg.GetMessage("alt workarea icon text") & " " & HttpUtility.HtmlAttributeEncode(GetCookieValue("UserName")) & """ title=""" & m_refMsg.GetMessage("alt workarea icon text") & " " & HttpUtility.HtmlAttributeEncode(GetCookieValue("UserName")) & """ border=""0""></a> "
                    DisplayContent &= "<a href=""#"" OnClick=""javascript:ecmPopUpWindow('" & AppPath & "login.aspx', 'Login', " & LoginScreenWidth & ", 190, 0, 0);return false;""><img src=""" & AppImgPath & "icon_logout.gif?id=" & RandomNumber(2000) & """ alt=""" & m_refMsg.GetMessage("generic logout msg") & """ title=""" & m_refMsg.GetMessage("generic logout msg") & """ border=""0""></a> "
                    DisplayContent &= "</td></tr></table>"
                    DisplayContent &= toolbarHtml & "<tr><td>"
                    'Include html here
                    DisplayContent &= html
                    DisplayContent &= "</td></tr></table>"
                Else ' read only
                    DisplayContent &= html
                End If ' can iEdit
            Else 'borders off
                DisplayContent &= html
            End If ' show any borders
        Catch ex As Exception
            ' rethrow so the remaining code will not render
            Throw
        End Try
    End Function

#End Region
End Class
