Imports System.Text

''' <summary>
''' EkWebMenu members that its own files call and none of them defines: the two enums, the login
''' and border checks, the dispatch to the display types' menus, the script and table headers of
''' the toolbar, the legacy menu calls and the small helpers.
''' </summary>
Partial Public Class EkWebMenu

    ''' <summary>
    ''' The kind of item EkTbContentMenuConfig builds the content menu for.
    ''' </summary>
    Public Enum ContentMenuType
        Content
        Forms
        Product
    End Enum

    ''' <summary>
    ''' The form EkTbGetMenuBar writes the buttons in: table cells, list items or UX menu JSON.
    ''' </summary>
    Private Enum ToolbarOutputType
        Table
        List
        JSON
    End Enum

    ''' <summary>
    ''' The login the request's cookie carries: a signed-in user with a session.
    ''' </summary>
    Private Function EkTbCookieLoginInfo() As Boolean
        Return IsLoggedIn
    End Function

    ''' <summary>
    ''' True when the item's permissions are loaded, so its border and toolbar can be drawn.
    ''' </summary>
    Private Function EkTbGenerateBorder() As Boolean
        Return m_userPermissions IsNot Nothing
    End Function

    ''' <summary>
    ''' Fills the menu with the buttons of the current display type.
    ''' </summary>
    Private Sub EkTbMenuConfig()
        ' The menus read the folder's path and the item's rights through the content object, which
        ' the permission check creates for some display types only.
        If m_objContRef Is Nothing Then
            m_objContRef = New Content.EkContent(m_RequestInfo)
        End If
        Select Case DisplayType.DisplayType
            Case DisplayType.Content
                EkTbContentMenuConfig(ContentMenuType.Content)
            Case DisplayType.Form
                EkTbContentMenuConfig(ContentMenuType.Forms)
            Case DisplayType.Poll
                EkTbPollConfig()
            Case DisplayType.Product
                EkTbCommerceProduct()
            Case DisplayType.Collection
                EkTbCollectionConfig()
            Case DisplayType.ListSummary, DisplayType.ListSummaryRecursive, DisplayType.SingleSummary
                EkTbSummaryConfig()
            Case DisplayType.Folder
                EkTbfolderConfig()
            Case DisplayType.Blog
                EkTbBlogPostConfig()
            Case DisplayType.BlogRoll
                EkTbBlogRollConfig()
            Case DisplayType.BlogCategories
                EkTbBlogCatConfig()
            Case DisplayType.BlogEntries
                EkTbBlogEntriesConfig()
            Case DisplayType.BusinessRule
                EkTbBusinessRuleConfig()
            Case DisplayType.AnalyticsTracker
                EkTbAnalyticsTrackerConfig()
            Case DisplayType.ContentRating
                EkTbContentRatingConfig()
            Case DisplayType.ContentFlagging
                EkTbContentFlaggingConfig()
            Case DisplayType.ContentList
                EkTbContentListConfig()
            Case DisplayType.Taxonomy
                EkTbTaxonomyConfig()
            Case DisplayType.Image
                EkTbImageConfig()
            Case DisplayType.CommunityProfile
                EkTbCommunityProfileConfig()
            Case DisplayType.CommunityMessaging
                EkTbCommunityMessagingConfig()
            Case DisplayType.CommunityInvite
                EkTbCommunityInviteConfig()
            Case DisplayType.CommunityUserSearch
                EkTbCommunityUserSearch()
            Case DisplayType.SocialBar
                EkTbCommunitySocialBar()
            Case Else
                EkTbGetGenericButtons()
        End Select
    End Sub

    ''' <summary>
    ''' The toolbar's script, once per menu; the UX menu brings its own, and its data stays plain
    ''' JSON.
    ''' </summary>
    Private Function EkTbGetWebMenuScript() As String
        If g_ekTbWebScriptAdded OrElse Convert.ToInt32(MenuType.MenuType) = Convert.ToInt32(MenuType.UXMenu) Then
            Return ""
        End If
        g_ekTbWebScriptAdded = True
        Return "<script type=""text/javascript"" src=""" & g_appPath & "java/webtoolbar.js""></script>" & Environment.NewLine
    End Function

    ''' <summary>
    ''' The script of the legacy toolbar: EkTbWebMenuPopUpWindow(url, name, width, height, scrollbars,
    ''' resizable), which the buttons' commands call.
    ''' </summary>
    Private Function EkTbGetLegacyPopupScript() As String
        g_ektbLegacyScriptAdded = True
        Return "<script type=""text/javascript""><!--" & Environment.NewLine &
            "function EkTbWebMenuPopUpWindow(url, name, width, height, scrollbars, resizable) {" & Environment.NewLine &
            "  var w = window.open(url, name, 'width=' + width + ',height=' + height + ',scrollbars=' + scrollbars + ',resizable=' + resizable + ',status=0,toolbar=0,location=0,menubar=0');" & Environment.NewLine &
            "  if (w) { w.focus(); }" & Environment.NewLine &
            "}" & Environment.NewLine &
            "//-->" & Environment.NewLine & "</script>" & Environment.NewLine
    End Function

    ''' <summary>
    ''' The opening table and row of the legacy toolbar, in the menu's border colour; the caller
    ''' adds the cells and closes both.
    ''' </summary>
    Private Function EkTbGetLegacyToolbar() As String
        Return "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"" style=""border: " & MenuBorderWidth & "px solid " & MenuBorderColor & ";""><tr>"
    End Function

    ''' <summary>
    ''' Sets the menu up for the object id and, when the toolbar is drawn for it, adds its buttons
    ''' to menuObj (a Collection).
    ''' </summary>
    Private Sub EkTbLegacyMenuConfig(ByVal menuObj As Object, ByVal id As Object)
        m_menuInformation.ObjectId = CLng(id)
        If EkTbDrawToolbar() Then
            EkTbMenuConfig()
            For Each button As EkWebMenuButton In m_menuInformation.Buttons
                If button IsNot Nothing Then
                    menuObj.Add(button)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The legacy toolbar of the buttons in menuObj: one table cell a button.
    ''' </summary>
    Private Function EkTbLegacyMenu(ByVal menuObj As Object, ByVal id As Object) As Object
        Dim markup As New StringBuilder(EkTbGetLegacyToolbar())
        For Each button As EkWebMenuButton In menuObj
            If button.Enabled Then
                markup.Append(EkTbCreateButton(button.EventCommand, button.AltText, button.Icon))
            End If
        Next
        markup.Append("</tr></table>")
        Return markup.ToString()
    End Function

    ''' <summary>
    ''' The caller's AddText where one is set, else the menu's own text.
    ''' </summary>
    Private Function GetAddButtonText(ByVal text As String) As String
        If String.IsNullOrEmpty(AddText) Then
            Return text
        End If
        Return AddText
    End Function

    ''' <summary>
    ''' True when the add buttons are left out: there is no folder to add to.
    ''' </summary>
    Private Function SkipAddButton() As Boolean
        Return m_menuInformation.FolderId < 0
    End Function

    ''' <summary>
    ''' True for a browser on a Mac (the user agent names one).
    ''' </summary>
    Private Function IsMac() As Boolean
        If Not m_bIsMacInit Then
            m_bIsMac = InStr(1, Convert.ToString(m_strUserAgent), "Mac", CompareMethod.Text) > 0
            m_bIsMacInit = True
        End If
        Return m_bIsMac
    End Function

    Private Function IsForm() As Boolean
        Return DisplayType.DisplayType = DisplayType.Form
    End Function

    ''' <summary>
    ''' The name of the UX menu: the id of the control the menu is for.
    ''' </summary>
    Private Function GetControlName() As String
        Return Convert.ToString(m_menuInformation.ControlId)
    End Function

End Class
