Imports Jallavik.Cms.Common.EkFunctions

Partial Public Class ApplicationAPI
    Inherits ApiSupport

#Region "Menu File Getter"
    ''' <summary>
    ''' Menu titles keyed by menu id as a string. Both menu builders refill this, and the drop-menu
    ''' functions read it to default a link's text when no title is passed.
    ''' </summary>
    Protected ecmCMenuTitle As Collection
    ''' <summary>
    ''' Menu links keyed the same way as the titles. A non-empty link becomes the href of the
    ''' drop-menu anchor; an empty one leads to the javascript fallback anchor.
    ''' </summary>
    Protected ecmcMenuLinks As Collection

    ' ################## Menu Support JS for Client

    Protected m_bMessagesRetrived As Boolean

    ''' <summary>
    ''' Set after the first built menu has added the ek_menu.js include, so later calls on the same
    ''' instance don't add it again. While it is False, ecmDHTML_DropMenu writes a plain "#" link,
    ''' because the menu script is not on the page.
    ''' </summary>
    Protected bMenuJSInclude As Boolean

    ' Purpose:  To generated Menu Content. Use after including menu.js in the head section of your HTML
    ' Usage called from the workarea/content.aspx page would be
    '               API.EkApplicationRef.ecmDHTML_GenerateMenu("2") 'Menu Id
    Public Function ecmDHTML_GenerateMenu(ByVal ids As String) As String 'Multiple sub menus
        ' Two buffers are kept. result collects addMenuItem calls and menuScript collects the Menu
        ' constructors. At the end the constructors are written ahead of the items that use them.
        Dim result As String = ""
        Dim menuItem As Collection
        Dim subMenu As Collection
        Dim menuPerms As Object
        Dim i As Integer
        Dim menuIndex As Integer
        Dim linkType As Boolean
        Dim url As String
        Dim popupUrl As String
        Dim addContentScript As String
        Dim editMenuScript As String
        Dim menuScript As Object = ""
        Dim currentMenuId As String = ""
        Dim Err As String
        Dim MenuData As Jallavik.Cms.Content.EkContent
        Dim ApplyPerm As Boolean

        Try
            ' ids is a comma-separated list. Empty entries are skipped, so "2,,5" builds menus 2
            ' and 5.
            Dim assortedIDs As String() = Split(ids, ",")
            Err = ""
            MenuData = EkContentRef
            ' The title and link collections are rebuilt on each call. After this call, the
            ' drop-menu functions can only find the menus named in this call's ids.
            ecmCMenuTitle = New Collection
            ecmcMenuLinks = New Collection

            ApplyPerm = False

            'make sure any menu messages are obtained
            If GenerateBorder() = True Then
                If Not m_bMessagesRetrived Then
                    m_bMessagesRetrived = True
                End If
            End If

            ' What runs on server to get correct javascript for menu headers
            ' (function needed from www.dynamicdrive.com)
            For i = LBound(assortedIDs) To UBound(assortedIDs)
                If assortedIDs(i) <> "" Then
                    ' Counter for the sub menu names. The first sub menu of menu 7 is Menu7_1, the
                    ' next Menu7_2, and so on.
                    menuIndex = 1 'Each menu has a ROOT sub Menu with ITEMS, use Index of 1 since Menu is added to Rool Sub Menu
                    menuItem = MenuData.GetMenuByID(assortedIDs(i), CmsPreview, True)
                    If Err <> "" Then
                        Throw New System.Exception(Err)
                    End If
                    If menuItem.Count > 0 Then
                        ' Permissions come from the menu's folder. A non-empty result with
                        ' IsAllowed true lets the Add Content and Edit Menu items be added further
                        ' down.
                        menuPerms = MenuData.MenuPermissions(menuItem.Item("FolderID"))
                        If Err <> "" Then
                            Throw New System.Exception(Err)
                        End If
                        ApplyPerm = False
                        If menuPerms.count Then
                            ApplyPerm = menuPerms.Item("IsAllowed")
                        End If
                        ' The id goes through CLng, so "007" becomes "7" in the script names and
                        ' collection keys. A non-numeric id throws, and the catch returns the
                        ' message instead of script.
                        currentMenuId = CStr(CLng(assortedIDs(i)))
                        ' Only menus that have items get a constructor and are recorded in the
                        ' title and link collections. A menu without items only gets one empty
                        ' addMenuItem call.
                        If menuItem.Item("Items").Count Then 'Has Submenus
                            menuScript = menuScript & "window.Menu" & currentMenuId & " = new Menu(""" & JsString(menuItem.Item("MenuTitle")) & """);" & vbCrLf
                            ' Collection keys must be strings, so the normalized id is used. If
                            ' the same id appears twice in the list, Add throws and the method
                            ' returns the exception message.
                            ecmCMenuTitle.Add(CStr(menuItem.Item("MenuTitle")), currentMenuId) 'collection key can not be a number
                            ecmcMenuLinks.Add(CStr(menuItem.Item("MenuLink")), currentMenuId)
                            For Each subMenu In menuItem.Item("Items")
                                If subMenu("ItemType") = "4" Then 'Sub Menu
                                    ' The sub menu constructor is put in front of everything built
                                    ' so far, so it is declared before the script that follows it.
                                    menuScript = "window.Menu" & currentMenuId & "_" & CStr(menuIndex) & " = new Menu(""" & JsString(subMenu.Item("ItemTitle")) & """);" & vbCrLf & menuScript & vbCrLf
                                    result = result & AddSubMenu(currentMenuId & "_" & CStr(menuIndex), subMenu("ItemID"), subMenu("Menu"), menuScript, ApplyPerm)
                                    If CStr(subMenu.Item("ItemLink")) <> "" Then ' Add link to sub menu
                                        ' The sub menu entry's action is a location assignment.
                                        ' JsString is applied twice: once to fit the URL into the
                                        ' single-quoted JS, and once to fit the whole action into
                                        ' the double-quoted argument.
                                        result = result & "Menu" & currentMenuId & ".addMenuItem(Menu" & currentMenuId & "_" & CStr(menuIndex) & ", """ & JsString("location='" & JsString(subMenu.Item("ItemLink")) & "'") & """);" & vbCrLf
                                    Else
                                        result = result & "Menu" & currentMenuId & ".addMenuItem(Menu" & currentMenuId & "_" & CStr(menuIndex) & ");" & vbCrLf
                                    End If
                                    menuIndex = menuIndex + 1
                                Else ' Add Item to Main Menu
                                    url = subMenu.Item("ItemLink")
                                    linkType = False
                                    If subMenu.Item("ItemType") = "5" Then
                                        linkType = True
                                    End If
                                    If subMenu.Item("ItemType") = "2" AndAlso subMenu.Item("ContentType") = "hyperlinks" Then
                                        linkType = True
                                    End If
                                    If (linkType = True) Then
                                        If InStr(1, url, "://") = 0 Then
                                            url = "http://" & url
                                        End If
                                    End If
                                    ' ItemTarget picks the action. "popup" uses window.open,
                                    ' "parent" and "top" set that window's location, and any other
                                    ' value sets the current location.
                                    If subMenu.Item("ItemTarget") = "popup" Then
                                        result = result & "Menu" & currentMenuId & ".addMenuItem(""" & JsString(subMenu.Item("ItemTitle")) & """,""" & JsString("window.open('" & JsString(url) & "')") & """);" & vbCrLf
                                    ElseIf subMenu.Item("ItemTarget") = "parent" Then
                                        result = result & "Menu" & currentMenuId & ".addMenuItem(""" & JsString(subMenu.Item("ItemTitle")) & """,""" & JsString("parent.window.location='" & JsString(url) & "'") & """);" & vbCrLf
                                    ElseIf subMenu.Item("ItemTarget") = "top" Then
                                        result = result & "Menu" & currentMenuId & ".addMenuItem(""" & JsString(subMenu.Item("ItemTitle")) & """,""" & JsString("top.window.location='" & JsString(url) & "'") & """);" & vbCrLf
                                    Else
                                        result = result & "Menu" & currentMenuId & ".addMenuItem(""" & JsString(subMenu.Item("ItemTitle")) & """,""" & JsString("location='" & JsString(url) & "'") & """);" & vbCrLf
                                    End If
                                End If
                            Next
                        Else
                            result = result & "Menu" & currentMenuId & ".addMenuItem("""","""");" & vbCrLf
                        End If
                        ' The editing items appear only when the folder allows it and the page is
                        ' not a CMS preview. Both open workarea pages in a pop-up of 900 by 600.
                        If ((ApplyPerm And CmsPreview = False)) Then ' Add Edit item
                            popupUrl = AppPath & "collectiontree.aspx?action=AddLink&addto=menu&noworkarea=1&nid=" & CStr(CLng(assortedIDs(i))) & "&folderid=" & menuItem.Item("FolderID")
                            addContentScript = "ecmPopUpWindow('" & popupUrl & "', 'Admin400', 900, 600, 1, 1);"
                            popupUrl = AppPath & "workarea.aspx?page=collections.aspx&action=ViewMenu&nid=" & CStr(CLng(assortedIDs(i))) & "&folderid=" & menuItem.Item("FolderID")
                            editMenuScript = "ecmPopUpWindow('" & popupUrl & "', 'Admin400', 900, 600, 1, 1);"
                            result = result & "Menu" & currentMenuId & ".addMenuItem(""<img align='absmiddle' src='" & AppImgPath & "btn_add_item.gif'> Add Content"",""" & addContentScript & """);" & vbCrLf
                            result = result & "Menu" & currentMenuId & ".addMenuItem(""<img align='absmiddle' src='" & AppImgPath & "icon_edit.gif'> Edit Menu"",""" & editMenuScript & """);" & vbCrLf
                        End If
                    End If
                End If
            Next
            ' The script is wrapped only if at least one listed id produced a menu. writeMenus is
            ' called through the last menu processed. The order is constructors, then items, then
            ' writeMenus.
            If currentMenuId <> "" Then
                If menuScript.Length > 0 Then
                    result = "<SCRIPT type=""text/javascript"" LANGUAGE=""JavaScript1.2"">" & vbCrLf & menuScript & vbCrLf & result & vbCrLf
                    result = result & "Menu" & currentMenuId & ".writeMenus();" & vbCrLf
                    result = result & "</script>"
                End If
                If bMenuJSInclude = False Then
                    result = "<script type=""text/javascript"" language=""JavaScript"" src=""" & AppPath & "java/ek_menu.js""></script>" & vbCrLf & result
                    bMenuJSInclude = True
                End If
            End If
        Catch ex As Exception
            ' Any failure replaces the whole output with the exception message.
            result = ex.Message
        Finally
            menuItem = Nothing
            MenuData = Nothing
        End Try
        Return (result)
    End Function

    ''' <summary>
    ''' Nothing and DBNull both give "". Any other value is JavaScript-string-encoded, so quotes and
    ''' backslashes can sit inside a quoted JS literal.
    ''' </summary>
    Private Shared Function JsString(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return System.Web.HttpUtility.JavaScriptStringEncode(CStr(value))
    End Function

    ''' <summary>
    ''' Builds the expression window['Menu&lt;id&gt;'] for use inside an onMouseOver attribute. The
    ''' id is JS-encoded inside the quotes, and then the whole expression is attribute-encoded.
    ''' </summary>
    Private Shared Function MenuRef(ByVal id As String) As String
        Return System.Web.HttpUtility.HtmlAttributeEncode("window['Menu" & JsString(id) & "']")
    End Function

    ''' <summary>
    ''' Refills only the title and link collections, with no script. Unlike ecmDHTML_GenerateMenu,
    ''' it keys them by the id exactly as given, without normalizing it.
    ''' </summary>
    Private Sub GenerateMenuTitleLinks(ByVal ids As String)
        Dim menuItem As Collection
        Dim i As Integer
        Dim Err As String
        Dim MenuData As Jallavik.Cms.Content.EkContent
        Try
            Dim menuTitle As String
            Dim assortedIDs As String() = Split(ids, ",")

            Err = ""
            MenuData = EkContentRef
            ecmCMenuTitle = New Collection
            ecmcMenuLinks = New Collection

            ' What runs on server to get correct title for menu (also can be done on client)
            For i = LBound(assortedIDs) To UBound(assortedIDs)
                If assortedIDs(i) <> "" Then
                    menuItem = MenuData.GetMenuByID(assortedIDs(i), CmsPreview, True)
                    If Err <> "" Then
                        Throw New System.Exception(Err)
                    End If
                    If menuItem.Count > 0 Then
                        menuTitle = assortedIDs(i)
                        If menuItem.Item("Items").Count Then 'Has Submenus
                            ecmCMenuTitle.Add(CStr(menuItem.Item("MenuTitle")), menuTitle)
                            ecmcMenuLinks.Add(CStr(menuItem.Item("MenuLink")), menuTitle)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' The failure is rethrown carrying only the original message.
            Throw New System.Exception(ex.Message)
        Finally
            menuItem = Nothing
            MenuData = Nothing
        End Try
    End Sub

    Public Function ecmWSDHTML_DropMenu(ByVal MenuIds As String, ByVal Id As String, ByVal Title As String) As String 'This a drop down menu
        Dim Html As String = ""
        ' Lets this drop menu work when no menu build has filled the collections on this instance.
        If (ecmCMenuTitle Is Nothing) Or (ecmcMenuLinks Is Nothing) Then 'Load cache menu data for command line
            GenerateMenuTitleLinks(MenuIds)
        End If
        If Title = "" Then
            ' This lookup is outside the Try, so an id that is not in the collection throws to the
            ' caller.
            Title = ecmCMenuTitle.Item(Id)
        End If
        Try
            ' If the link lookup fails, the error is swallowed. The Finally block then supplies
            ' the fallback anchor, which still opens the menu on hover.
            If ecmcMenuLinks.Item(Id) <> "" Then
                Html = "<a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(CStr(ecmcMenuLinks.Item(Id))) & """ onMouseOver=""window.showMenu(" & MenuRef(Id) & ");return true;"">" & Title & "</a>"
            End If
        Catch ex As Exception
        Finally
            If Html.Length = 0 Then
                Html = "<a href=""Javascript://"" onMouseOver=""window.showMenu(" & MenuRef(Id) & ");"">" & Title & "</a>"
            End If
        End Try
        Return (Html)
    End Function

    ''' <summary>
    ''' Unlike ecmWSDHTML_DropMenu, this never loads the collections itself. It depends on an
    ''' earlier ecmDHTML_GenerateMenu call on the same instance.
    ''' </summary>
    Public Function ecmDHTML_DropMenu(ByVal id As String, ByVal Title As String) As String 'This a drop down menu
        Dim Html As String = ""
        If Title = "" Then
            Title = ecmCMenuTitle.Item(id)
        End If
        Try
            If ecmcMenuLinks.Item(id) <> "" Then
                Html = "<a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(CStr(ecmcMenuLinks.Item(id))) & """ onMouseOver=""window.showMenu(" & MenuRef(id) & ");return true;"">" & Title & "</a>"
            End If
        Catch ex As Exception
        Finally
            If bMenuJSInclude = True Then
                If Html.Length = 0 Then
                    Html = "<a href=""Javascript://"" onMouseOver=""window.showMenu(" & MenuRef(id) & ");"">" & Title & "</a>"
                End If
            Else
                Html = "<a href=#>" & Title & "</a>"
            End If
        End Try
        Return (Html)
    End Function

#End Region

#Region "Random Content Getter"

    ''' <summary>
    ''' Shows one random item of the collection as a content block. XsltId 1 to 4 is passed as the
    ''' stylesheet override. Any other value, 5 included, passes 0, so ecmContentBlockEx falls back
    ''' to the item's default stylesheet. With no item, the result is "".
    ''' </summary>
    Public Function ShowRandomContent(ByVal CollectionID As Int64, ByVal XsltId As Int64) As String
        Dim RandVar As String = ""
        Dim GetAllSubFoldZero As Boolean = True
        Dim Rt As ApiSupport.RandomContentResult = GetRandomItemByColId(CollectionID, GetAllSubFoldZero, CmsPreview)
        If Rt.Item IsNot Nothing Then
            If XsltId > 0 And XsltId < 5 Then
                RandVar = ecmContentBlockEx(Rt.Item.ID, "", CInt(XsltId), Nothing)
            Else
                RandVar = ecmContentBlockEx(Rt.Item.ID, "", 0, Nothing)
            End If
        End If
        Rt = Nothing
        Return (RandVar)
    End Function

    ''' <summary>
    ''' Shows a random item's teaser with a "More" link to it. For a signed-in user outside site
    ''' preview, the table is wrapped in the collection toolbar. With no item, the result is "".
    ''' </summary>
    Public Function ShowRandomSummary(ByVal CollectionID As Int64) As String
        Dim output As String = ""
        Dim dostr As String = ""
        Dim GetAllSubFoldZero As Boolean = False
        Dim Rt As ApiSupport.RandomContentResult = GetRandomItemByColId(CollectionID, GetAllSubFoldZero, CmsPreview)
        If Rt.Item IsNot Nothing Then
            output = "<table border=""0"" cellspacing=""2"" cellpadding=""0"" width=""100%""><tr><td>"
            output = output & Rt.Item.Teaser
            output = output & "</td></tr><tr><td ALIGN=""right"">"
            ' The item's link is placed in the href as it is.
            output = output & "<a href=""" & Rt.Item.Links & """>More</a>"
            output = output & "</td></tr></table>"

            If UserId > 0 And SitePreview = 0 Then
                Dim toolbar As Object = CreateToolbarObj()
                toolbar.MenuContent.Append("<!--Jallavik CMS Collection -->")
                toolbar.MenuContent.Append(output & "<!--/Jallavik CMS Collection -->")
                toolbar.DisplayType.DisplayType = toolbar.DisplayType.Collection
                toolbar.ObjectInformation.ObjectId = CollectionID
                toolbar.ObjectInformation.ObjectType = "2"
                toolbar.ObjectInformation.ObjectLanguage = ContentLanguage
                output = toolbar.Render()
            End If
        End If
        dostr = output
        Rt = Nothing
        Return dostr
    End Function

#End Region

    ''' <summary>
    ''' Packs the page URL, the server name, the collection id and the query string into a keyed
    ''' collection for the RSS builder. Without an HTTP context, Url and ServerName are Nothing and
    ''' UrlParam is "".
    ''' </summary>
    Function ecmRssCollection(ByVal id As Int64) As String
        Dim RequestUrl As Object = Nothing
        Dim tempServerName As Object = Nothing
        Dim EkObjectType As Object
        tempServerName = Nothing
        EkObjectType = New Collection
        If IsContextValid() Then
            RequestUrl = System.Web.HttpContext.Current.Request.ServerVariables("URL")
            tempServerName = System.Web.HttpContext.Current.Request.ServerVariables("SERVER_NAME")
        End If
        EkObjectType.Add(RequestUrl, "Url")
        EkObjectType.Add(tempServerName, "ServerName")
        EkObjectType.Add(id, "ColId")
        If IsContextValid() AndAlso Not (System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING") = "") Then
            EkObjectType.Add(System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING"), "UrlParam")
        Else
            EkObjectType.Add("", "UrlParam")
        End If
        Dim os As String
        os = CType(EkContentRef.GetRssCollectionByID(EkObjectType), String)
        EkObjectType = Nothing
        Return (os)
    End Function

End Class
