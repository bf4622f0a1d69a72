Imports Jallavik.Cms.Common
Imports System.Text
Imports System.Web
Imports System.Web.Caching

''' <summary>
''' Builds the HTML, element ids and startup script for one collapsible menu tree from a MenuData
''' structure, and works out from the current request which item and branch to mark as selected.
''' Rendering keeps state in fields. GetSmartMenu resets that state through InitializeMenu, then
''' writes the header, the recursive item walk and the footer in that order, because the footer's
''' script reads the selection the walk records. Finished markup and database lookups are kept in
''' the ASP.NET application cache.
''' </summary>
Public Class Navigation
    Inherits CommonApi

    #Region "Member Variables"

    ''' <summary>
    ''' Set through ControlID. Element ids and script keys use its hex hash, not this raw id.
    ''' </summary>
    Private m_ServerControlId As String = ""
    ''' <summary>
    ''' Hex string from String.GetHashCode of ControlID. It never contains an underscore, so it
    ''' stays the first segment when ids are split on "_". It is empty when ControlID is empty,
    ''' which leaves the hash prefix as just "_".
    ''' </summary>
    Private m_ServerControlIdHashCode As String = ""
    Private m_enableSmartOpen As Boolean = True
    Private m_rootLevel As Boolean = True
    ''' <summary>
    ''' Suffix counter for GetUniqueId. InitializeMenu resets it to 0, so each render numbers from
    ''' 1.
    ''' </summary>
    Private m_idCounter As Integer = 0

    ''' <summary>
    ''' Id of the menu being rendered, taken from MenuData.ID in GetSmartMenu. In element ids the
    ''' menu's own level is written as submenu 0, not as this value.
    ''' </summary>
    Private m_MenuId As Long = 0
    ''' <summary>
    ''' Submenu whose elements are being written right now. GetElementId reads it, ProcessMenuData
    ''' overwrites it, and ProcessMenuItemData restores it after each child submenu, so it follows
    ''' the position of the recursive walk.
    ''' </summary>
    Private m_SubmenuId As Long = 0

    Private m_EkIdPrefix As String = "ekmensel_"
    Private m_EkIdSubmenuDelimiter As String = "_"
    Private m_EkNamePrefix As String = "ekmengrp_"
    ''' <summary>
    ''' Full id of the selected item, in the form hash_menu_submenu_item_position. It is filled from
    ''' the ekmensel query parameter or by the first item matched during the walk. Once it is
    ''' non-empty, later items are compared against it by equality.
    ''' </summary>
    Private m_SelectedMenuItem As String = ""
    ''' <summary>
    ''' Numeric ekfrm and id/pageid query values. -1 means the parameter was absent or not numeric.
    ''' </summary>
    Private m_EkFrmId As Long = -1
    Private m_ContentId As Long = -1

    Private m_showRootFolder As Boolean = False
    Private m_startWithRootFolderCollapsed As Boolean = False
    ''' <summary>
    ''' One-shot flag that InitializeMenu sets when the root folder is shown expanded. The first
    ''' non-root item list consumes it and is rendered without the hidden class.
    ''' </summary>
    Private m_openChildMenuFlag As Boolean = False
    Private m_autoCollapseBranches As Boolean = False
    Private m_startCollapsed As Boolean = True
    Private m_launchLinksInNewWindow As Boolean = True
    Private m_508Compliant As Boolean = False
    Private m_enable508NavigationHeadings As Boolean = True
    ''' <summary>
    ''' Holds Request.RawUrl, so it includes the query string. Link, folder and template matching
    ''' test it with substring checks.
    ''' </summary>
    Private m_querystringFilePath As String = ""
    ''' <summary>
    ''' Submenu whose button link first matched the URL. It stays -1 until found and is set at most
    ''' once per render; m_templateMatchId below follows the same rule for template matches.
    ''' </summary>
    Private m_buttonFilePathMatchId As Long = -1
    Private m_enableSubmenuLinkPathMatching As Boolean = True
    Private m_templateMatchId As Long = -1
    Private m_enableSubmenuTemplateMatching As Boolean = True
    Private m_enableMouseOverPopUp As Boolean = False
    Private m_renderElementNames As Boolean = False
    Private m_accessibilitySelectedMessage As String = " (Selected)"
    Private m_singleEditButton As Boolean = False
    ''' <summary>
    ''' Set after the first edit command is rendered, so that SingleEditButton drops every later
    ''' one.
    ''' </summary>
    Private m_editButtonRendered As Boolean = False
    ''' <summary>
    ''' Per-render memo from submenu id to its lower-cased, semicolon-separated template list, so
    ''' each submenu is looked up in the cache or database once per render.
    ''' </summary>
    Private m_submenuTemplateAssociations As Hashtable = Nothing
    Private m_wrappingClassName As String = ""
    ''' <summary>
    ''' Current nesting depth. ProcessMenuData raises it on entry and lowers it on exit, and item
    ''' wrappers take the class ekmenu_menu_level_N from it.
    ''' </summary>
    Private m_menuLevel As Integer = 0
    Private m_displayXslt As String = ""

    ''' <summary>
    ''' Stylesheet names treated as built in by IsBuiltinStylesheet. The first entry is the default
    ''' when no stylesheet path is given.
    ''' </summary>
    Private m_SmartMenuStyles As String() = _
        {"shuttermenu_workarea_vista.css", _
         "shuttermenu_workarea.css", _
         "shuttermenu_blue.css", _
         "shuttermenu_blue_reflect.css", _
         "shuttermenu_black_vista.css", _
         "shuttermenu_black_static_vista.css", _
         "shuttermenu_black_static_vista_horiz.css", _
         "shuttermenu_gold_reflect.css", _
         "shuttermenu_darkgold_reflect.css", _
         "shuttermenu_gray.css", _
         "shuttermenu_gray_reflect.css", _
         "shuttermenu_green.css", _
         "shuttermenu_green_reflect.css", _
         "treemenuex.css", _
         "treemenuex_images.css", _
         "vert_popup_shuttermenu_workarea_vista.css", _
         "vert_popupmenu_offset_workarea_vista.css", _
         "vert_popupmenu_workarea_vista.css", _
         "dropdown_right_workarea_vista.css", _
         "horiz_dropdown_right_workarea_vista.css"}

    #End Region

    #Region "Menu-Related Functions"

    ''' <summary>
    ''' Created lazily by the Trace property.
    ''' </summary>
    Private m_trace As MenuTracing
    Private m_logInfo As Boolean = True
    Private m_ekmenselIdFound As Boolean = True
    Private m_buttonFilePathDetails As String = String.Empty
    Private m_templateAssociationDetails As String = String.Empty

#Region "Application Level Caching"
    Const m_applicationCachePrefix As String = "JallavikSmartMenu"
    ''' <summary>
    ''' Lifetime in seconds of entries written by PutCache. GetCache only reads when it is above 0.
    ''' </summary>
    Private m_cacheInterval As Double = 600

#End Region

    ''' <summary>
    ''' Produces the id of the branch the client script should open first. A selection for this
    ''' control wins, whether it came from ekmensel or was recorded by the walk, and is cut to its
    ''' first three segments: "1a2b_12_34_567_2" becomes "1a2b_12_34". Otherwise the sources are
    ''' tried in order: content-id association, form-id association, button link match, then
    ''' template match. The first non-negative id is used, and "" is returned when nothing matches.
    ''' </summary>
    Private Function GetActiveMenuId() As String
        Dim returnValue As String = ""
        Dim activeMenuId As Long = -1
        If (m_SelectedMenuItem.Length > 0) AndAlso (m_SelectedMenuItem.IndexOf(GetHashPrefix()) >= 0) Then
            returnValue = m_SelectedMenuItem
            Dim idArray() As String = returnValue.Split("_")
            If idArray.Length >= 3 Then
                returnValue = idArray(0).ToString & "_" & idArray(1).ToString & "_" & idArray(2).ToString
            End If
        Else
            ' GetActiveSubmenuId returns -1 on error, which passes control to the next source. Any
            ' non-negative result, 0 included, counts as found.
            If m_ContentId >= 0 Then
                activeMenuId = GetActiveSubmenuId(GetMenuId, m_ContentId)
                If activeMenuId >= 0 Then
                    Trace.AddInfo("folder association found for contentId: " & activeMenuId.ToString)
                End If
            End If
            If (activeMenuId < 0) AndAlso (m_EkFrmId >= 0) Then
                activeMenuId = GetActiveSubmenuId(GetMenuId, m_EkFrmId)
                If activeMenuId >= 0 Then
                    Trace.AddInfo("folder association found for formId: " & activeMenuId.ToString)
                End If
            End If

            If (activeMenuId < 0) AndAlso (m_enableSubmenuLinkPathMatching) AndAlso (m_buttonFilePathMatchId >= 0) Then
                activeMenuId = m_buttonFilePathMatchId
                If activeMenuId >= 0 Then
                    Trace.AddInfo("Submenu Match Found, Menu ID: " & activeMenuId.ToString & ", Details: " & m_buttonFilePathDetails)
                End If
            End If

            If (activeMenuId < 0) AndAlso (m_enableSubmenuTemplateMatching) AndAlso (m_templateMatchId >= 0) Then
                activeMenuId = m_templateMatchId
                If activeMenuId >= 0 Then
                    Trace.AddInfo("Submenu Match Found, Menu ID: " & activeMenuId.ToString & ", Details: " & m_templateAssociationDetails)
                End If
            End If

            ' The menu's own id maps to the two-segment form hash_menu. Any other submenu maps to
            ' hash_menu_submenu, so menu 12 with submenu 34 under hash "1a2b" gives "1a2b_12_34".
            If activeMenuId >= 0 Then
                If activeMenuId = GetMenuId() Then
                    returnValue = (GetHashPrefix() & activeMenuId.ToString)
                Else
                    returnValue = GetHashPrefix() & GetMenuId().ToString & m_EkIdSubmenuDelimiter & activeMenuId.ToString
                End If
            Else
                Trace.AddInfo("No matches were found to any submenus.")
            End If
            If (m_SelectedMenuItem.Length = 0) Then
                Trace.AddInfo("No matches were found to any menu-items.")
            End If
        End If
        Return returnValue
    End Function
    Private Function GetMenuId() As Long
        Return m_MenuId
    End Function
    ''' <summary>
    ''' For hash "1a2b" and menu 12 this gives "1a2b_12".
    ''' </summary>
    Private Function GetMenuIdString() As String
        Return GetHashPrefix() & GetMenuId().ToString
    End Function
    Private Function GetSubmenuId() As Long
        Return m_SubmenuId
    End Function
    ''' <summary>
    ''' Reads the current m_SubmenuId, so the result depends on where the recursive walk currently
    ''' is.
    ''' </summary>
    Private Function GetMenuSubmenuIdString() As String
        Return (GetMenuIdString() & m_EkIdSubmenuDelimiter & GetSubmenuId().ToString)
    End Function
    Private Function GetControlHashCode() As String
        Return m_ServerControlIdHashCode
    End Function
    Private Function GetHashPrefix() As String
        Return GetControlHashCode() & "_"
    End Function
    Private Function GetMenuSubmenuIdString(ByVal subMenuId As Long) As String
        Return (GetMenuIdString() & m_EkIdSubmenuDelimiter & subMenuId.ToString)
    End Function

#Region "Element Id Functions"

    ''' <summary>
    ''' Joins the name with exactly one underscore. "button" and "_button" both give
    ''' "1a2b_12_34_button", and an empty name gives the bare submenu id.
    ''' </summary>
    Private Function GetElementId(Optional ByVal name As String = "") As String
        Dim nameSuffix As String = ""
        If (name.Length <> 0) Then
            If name.StartsWith("_") Then
                nameSuffix = name
            Else
                nameSuffix = "_" & name
            End If
        End If
        Return GetMenuSubmenuIdString() & nameSuffix
    End Function
    Private Function GetElementIdString(Optional ByVal name As String = "") As String
        Return " id=""" & GetElementId(name) & """ "
    End Function
    ''' <summary>
    ''' The counter is shared by the whole render, so ids from GetUniqueElementId never repeat
    ''' within one menu, even when the same name and submenu recur.
    ''' </summary>
    Private Function GetUniqueId() As Long
        m_idCounter += 1
        Return m_idCounter
    End Function
    Private Function GetUniqueElementId(Optional ByVal name As String = "") As String
        Return (GetElementId(name) & "_" & GetUniqueId().ToString)
    End Function
    Private Function GetUniqueElementIdString(Optional ByVal name As String = "") As String
        Return " id=""" & (GetUniqueElementId(name) & """ ")
    End Function

#End Region

#Region "Element Name Functions"

    ''' <summary>
    ''' Strips one leading underscore and falls back to "noname". "_link" gives "ekmengrp_link",
    ''' while "" and "_" both give "ekmengrp_noname".
    ''' </summary>
    Private Function GetElementName(Optional ByVal name As String = "") As String
        Dim returnValue As String = name
        If returnValue.StartsWith("_") Then
            If returnValue.Length > 1 Then
                returnValue = returnValue.Substring(1)
            Else
                returnValue = ""
            End If
        End If
        If (returnValue.Length = 0) Then
            returnValue = "noname"
        End If
        Return (m_EkNamePrefix & returnValue)
    End Function
    ''' <summary>
    ''' Name attributes are written only when m_renderElementNames is true. Otherwise every caller
    ''' gets an empty string.
    ''' </summary>
    Private Function GetElementNameString(Optional ByVal name As String = "") As String
        If m_renderElementNames Then
            Return " name=""" & (GetElementName(name) & """ ")
        Else
            Return ""
        End If
    End Function

#End Region

#Region "OnClick, OnDblClick Functions"

    ''' <summary>
    ''' Writes the same script to both onclick and ondblclick, with onClickOpen appended after the
    ''' handler. Handlers starting with "ekMenuEx." get a "return " prefix, so the handler's result
    ''' is what the browser receives. An empty handler yields no attributes at all, even when
    ''' onClickOpen is set.
    ''' </summary>
    Private Function GetOnClickDblClickString(ByVal eventHandler As String, Optional ByVal onClickOpen As String = "") As String
        Dim returnValue As String = ""
        If (eventHandler.Length <> 0) Then
            If eventHandler.StartsWith("ekMenuEx.") Then
                eventHandler = "return " & eventHandler
            End If
            returnValue = " onclick=""" & (eventHandler & onClickOpen & """ ondblclick=""" & eventHandler & onClickOpen & """ ")
        End If
        Return returnValue
    End Function

#End Region

#Region "OnMouseOver, OnMouseOut Functions"

    ''' <summary>
    ''' Each of these event helpers returns an empty string for an empty handler, so callers can
    ''' append the result unconditionally.
    ''' </summary>
    Private Function GetOnMouseOverString(ByVal eventHandler As String) As String
        Dim returnValue As String = ""
        If (eventHandler.Length <> 0) Then
            returnValue = " onmouseover=""" & (eventHandler & """ ")
        End If
        Return returnValue
    End Function
    Private Function GetOnMouseOutString(ByVal eventHandler As String) As String
        Dim returnValue As String = ""
        If (eventHandler.Length <> 0) Then
            returnValue = " onmouseout=""" & (eventHandler & """ ")
        End If
        Return returnValue
    End Function

#End Region

#Region "On Focus, OnBlur, OnKeyDown"

    Private Function GetOnFocusString(ByVal eventHandler As String) As String
        Dim returnValue As String = ""
        If (eventHandler.Length <> 0) Then
            returnValue = " onfocus=""" & (eventHandler & """ ")
        End If
        Return returnValue
    End Function
    Private Function GetOnBlurString(ByVal eventHandler As String) As String
        Dim returnValue As String = ""
        If (eventHandler.Length <> 0) Then
            returnValue = " onblur=""" & (eventHandler & """ ")
        End If
        Return returnValue
    End Function
    Private Function GetOnKeyDownString(ByVal eventHandler As String) As String
        Dim returnValue As String = ""
        If (eventHandler.Length <> 0) Then
            returnValue = " onkeydown=""" & (eventHandler & """ ")
        End If
        Return returnValue
    End Function

#End Region

#Region "Class Name(s)"

    ''' <summary>
    ''' The postfix is added only when postfixFlag is true. ("ekmenu_button", True, "_selected")
    ''' gives class="ekmenu_button_selected", and an empty name writes no attribute.
    ''' </summary>
    Private Function GetClassString(ByVal name As String, Optional ByVal postfixFlag As Boolean = False, Optional ByVal postfixString As String = "") As String
        Dim returnValue As String = ""
        If (name.Length <> 0) Then

            returnValue = " class=""" & name & IIf(postfixFlag, postfixString, "") & """ "
        End If
        Return returnValue
    End Function

#End Region

    ''' <summary>
    ''' Renders one submenu: its button, optionally wrapped in a link and, for accessibility, in an
    ''' h3 heading, followed by its child items through ProcessMenuItemData. Along the way it sets
    ''' m_SubmenuId, so every id written here and in the children carries this submenu. It also
    ''' records the first link-path and template matches that GetActiveMenuId uses later. Nothing is
    ''' rendered when md.ID is not positive.
    ''' </summary>
    Private Function ProcessMenuData(ByVal md As Common.MenuData, ByVal selected As Boolean) As String
        Dim sb As New Text.StringBuilder
        Dim parentMenuSubmenuId As Long = 0
        ' Double quotes become apostrophes so the URL can sit inside a double-quoted href.
        Dim itemUrl As String = md.Link.Replace("""", "'")


        Dim validItemLink As Boolean = (itemUrl.Length > 0)

        ' Raised before any rendering and lowered at the end whatever md.ID is, which keeps the
        ' depth balanced across the recursion.
        m_menuLevel += 1

        If Not (IsNothing(md)) AndAlso (md.ID > 0) Then
            ' The menu's own id is written as submenu 0, so the top level always has ids like
            ' "1a2b_12_0".
            If md.ID = GetMenuId() Then
                m_SubmenuId = 0
            Else
                m_SubmenuId = md.ID
            End If
            ' The parent id handed to the child list follows the same rule: a parent equal to the
            ' menu id becomes 0.
            If (md.ParentID = GetMenuId()) Then
                parentMenuSubmenuId = 0
            Else
                parentMenuSubmenuId = md.ParentID
            End If

            ' Only the first submenu whose link matches the request is kept, because the check
            ' requires m_buttonFilePathMatchId to still be negative.
            If (validItemLink) AndAlso (m_enableSubmenuLinkPathMatching) AndAlso (m_buttonFilePathMatchId < 0) AndAlso (m_querystringFilePath.Length > 0) Then
                If Not (IsNothing(itemUrl)) AndAlso (itemUrl.Length > 0) Then
                    ' A direct substring hit against the request's raw URL wins. Otherwise,
                    ' LinkIt.aspx links are matched by their itemid value against ekfrm or id,
                    ' depending on the link's linkidentifier.
                    If itemUrl.Contains(m_querystringFilePath) Then
                        m_buttonFilePathMatchId = GetSubmenuId()
                        m_buttonFilePathDetails = "URL matches a Menu-Buttons Link: " & itemUrl
                    ElseIf (itemUrl.ToLowerInvariant.Contains("linkit.aspx")) Then
                        If m_EkFrmId >= 0 AndAlso itemUrl.ToLowerInvariant.Contains("linkidentifier=ekfrm") Then
                            If DoesLinkitMatch(itemUrl, m_EkFrmId) Then
                                m_buttonFilePathMatchId = GetSubmenuId()
                                m_buttonFilePathDetails = "URL file-name matches menu-buttons link, using LinkIt.aspx and ekfrm (Form ID)"
                            End If
                        ElseIf m_ContentId >= 0 AndAlso itemUrl.ToLowerInvariant.Contains("linkidentifier=id") Then
                            If DoesLinkitMatch(itemUrl, m_ContentId) Then
                                m_buttonFilePathMatchId = GetSubmenuId()
                                m_buttonFilePathDetails = "URL file-name matches menu-buttons link, using LinkIt.aspx and id (Content ID)"
                            End If
                        End If
                    End If
                End If
            End If

            ' Runs for every submenu until one matches. Each lookup goes through the per-render
            ' hashtable in DoesSubmenuTemplateMatch.
            If (m_enableSubmenuTemplateMatching) AndAlso (m_templateMatchId < 0) AndAlso (m_querystringFilePath.Length > 0) Then
                If DoesSubmenuTemplateMatch(GetSubmenuId()) Then
                    m_templateMatchId = GetSubmenuId()
                End If
            End If

            ' ***** SUBMENU BEGIN ***** 
            sb.Append("<div " & GetElementIdString())
            sb.Append(GetElementNameString("submenu"))
            sb.Append(GetClassString("ekmenu_submenu") & ">")
            ' The h3 opened here is closed further down under the same two conditions,
            ' accessibility on and headings on, so the markup stays balanced.
            If (m_508Compliant AndAlso m_enable508NavigationHeadings) Then
                sb.Append("<h3 " & GetClassString("ekmenu_accessible_submenu_navheading"))
                sb.Append(GetElementIdString("submenu_navheading"))
                sb.Append(GetElementNameString("submenu_navheading"))
                sb.Append(">")
            End If
            ' With accessibility on, an anchor is written even when there is no link, pointing at
            ' "#" with tabindex 0. It is closed below in the accessibility branch.
            If validItemLink Or m_508Compliant Then
                sb.Append("<a ")
                sb.Append(GetElementIdString("btnlink"))
                sb.Append(GetElementNameString("btnlink"))
                If (m_508Compliant) Then
                    sb.Append(" title=""" & HttpUtility.HtmlAttributeEncode(md.Title) & GetAccessiblilitySelectedMessage(selected) & """ ")
                    sb.Append("onfocus=""ekMenuEx.menuBtnLinkFocusHdlr(event);"" ")
                    sb.Append("onblur=""ekMenuEx.menuBtnLinkBlurHdlr(event)"" ")
                    sb.Append("tabindex=""0"" ")
                End If
                If validItemLink Then
                    sb.Append(GetClassString("ekmenu_submenu_btnlink"))
                    sb.Append(GetOnClickDblClickString("ekMenuEx.itemLinkClickHdlr(event);"))
                    sb.Append(" href=""" & itemUrl & """ ")
                Else
                    sb.Append(GetClassString("ekmenu_accessible_submenu_btnlink"))
                    sb.Append(" href=""#"" ")
                End If
                sb.Append("onkeydown=""ekMenuEx.menuBtnKeyHdlr(event);"" ")
                sb.Append(">")
            End If
            ' ***** SUBMENU-BUTTON BEGIN ***** 
            sb.Append("<span " & GetClassString("ekmenu_button", selected, "_selected"))
            sb.Append(GetElementIdString("button"))
            sb.Append(GetElementNameString("button"))

            sb.Append("onmouseover=""ekMenuEx.menuBtnMouseOverHdlr(event);"" ")
            sb.Append("onmouseout=""ekMenuEx.menuBtnMouseOutHdlr(event);"" ")
            sb.Append("onkeydown=""ekMenuEx.menuBtnKeyHdlr(event);"" ")
            ' Without a link, clicks on the span go to menuBtnClickHdlr. With a link, the anchor's
            ' click handler is used instead.
            If Not (validItemLink) Then
                sb.Append(GetOnClickDblClickString("ekMenuEx.menuBtnClickHdlr(event);"))
            End If
            sb.Append(" >")

            ' The alt text prefers the description and falls back to the title. Both are
            ' attribute-encoded.
            If md.Image.Length <> 0 Then
                sb.Append("<img src=""" & HttpUtility.HtmlAttributeEncode(md.Image) & """ ")
                sb.Append(GetClassString("ekmenu_button_image"))
                sb.Append(GetElementIdString("button_image"))
                sb.Append(GetElementNameString("button_image"))
                If (md.Description.Length <> 0) Then
                    sb.Append(" alt=""" & HttpUtility.HtmlAttributeEncode(md.Description) & """ ")
                Else
                    sb.Append(" alt=""" & HttpUtility.HtmlAttributeEncode(md.Title) & """ ")
                End If
                sb.Append(" />")
            End If
            ' If image exists, and override enabled, do not append the item-title
            If Not ((md.Image.Length > 0) And (md.ImageOverride)) Then
                sb.Append(md.Title)
            End If

            ' ***** SUBMENU-BUTTON END ***** 
            sb.Append("</span>")
            ' Closing mirrors opening. With accessibility on, the anchor is always open and gets
            ' the hidden selected text before it closes. Otherwise the anchor was opened only for
            ' a valid link.
            If (m_508Compliant) Then
                sb.Append(GetAccessiblilitySelectedMessage(selected, True))
                sb.Append("</a>")
                If (m_enable508NavigationHeadings) Then
                    sb.Append("</h3>")
                End If
            Else
                If validItemLink Then
                    sb.Append("</a>")
                End If
            End If

            ' The child list receives the parent id string of this submenu, for example
            ' "1a2b_12_0" for a first-level submenu.
            If Not (IsNothing(md.Item)) Then
                sb.Append(ProcessMenuItemData(md.Item, GetMenuSubmenuIdString(parentMenuSubmenuId)))
            End If

            sb.AppendLine("</div>")
            ' ***** SUBMENU END ***** 
        End If

        ProcessMenuData = sb.ToString()
        sb = Nothing
        m_menuLevel -= 1
    End Function
    ''' <summary>
    ''' Renders one list of items inside a submenu_items div, with a hidden input that carries
    ''' parentMenuSubmenuId for the client script. Leaf items become links, and items with a Menu
    ''' recurse into ProcessMenuData. It also decides selection and writes the first matched item's
    ''' id into m_SelectedMenuItem. Lists get the _hidden class, except the root list, the first
    ''' child list when the root folder starts expanded, and every list when StartCollapsed is
    ''' false.
    ''' </summary>
    Private Function ProcessMenuItemData(ByVal miDataArray As Common.MenuItemData(), ByVal parentMenuSubmenuId As String) As String
        Dim sb As New Text.StringBuilder
        Dim miData As Common.MenuItemData
        Dim itemId As String = ""
        Dim baseClassName As String = ""
        Dim selected As Boolean = False
        Dim itemClickEvent As String = ""
        Dim itemUrl As String = ""
        Dim itemTarget As String = ""
        Dim returnMenuLevel As Boolean = False
        Dim initialMenuLevel As Integer = 0
        Dim menuSuffix As String = ""
        Dim firstItem As Boolean = True

        ' The first call of a render is the root list. With ShowRootFolder, the ids of its
        ' wrapper, hidden input and list get a "_root" suffix.
        If m_rootLevel Then
            m_rootLevel = False
            If ShowRootFolder Then
                menuSuffix = "_root"
            End If
        ElseIf (m_openChildMenuFlag) Then
            m_openChildMenuFlag = False
        Else
            returnMenuLevel = m_startCollapsed
        End If
        ' if the menu has anything to print
        If (miDataArray.Length > 0) Then
            ' ***** SUBMENU_ITEMS BEGIN ***** 
            sb.Append("<div ")
            sb.Append(GetElementIdString("submenu_items" & menuSuffix))
            sb.Append(GetElementNameString("submenu_items"))
            sb.AppendLine(GetClassString("ekmenu_submenu_items", returnMenuLevel, "_hidden") & ">")
            sb.Append("<input type=""hidden"" ")
            sb.Append(GetElementIdString("parentid" & menuSuffix))
            sb.Append(GetElementNameString("parentid"))
            sb.AppendLine(" value=""" & parentMenuSubmenuId & """ />")

            ' ***** UNORDERED LIST BEGIN *****
            sb.Append("<ul ")
            sb.Append(GetElementIdString("unorderedlist" & menuSuffix))
            sb.Append(GetElementNameString("unorderedlist"))
            sb.AppendLine(GetClassString("ekmenu_unorderedlist") & ">")

            For Each miData In miDataArray
                ' With SingleEditButton, add-item commands are dropped entirely. Only the first
                ' edit command in the top-level submenu (id 0) is kept. Both kinds are recognised
                ' by image file names inside the item title.
                If m_singleEditButton AndAlso miData.ItemType = EkEnumeration.CMSMenuItemType.EctCommand Then
                    If miData.ItemTitle.Contains("btn_add_item.gif") Then
                        Continue For
                    ElseIf miData.ItemTitle.Contains("icon_edit.gif") Then
                        If GetSubmenuId() <> 0 Or m_editButtonRendered Then
                            Continue For
                        Else
                            m_editButtonRendered = True
                        End If
                    End If
                End If

                selected = False
                ' Counts only the items that survived the skip above, so the last segment is the
                ' item's 1-based position in the rendered list. Item 567 in second place under
                ' submenu 34 gives "1a2b_12_34_567_2", the same format ekmensel carries.
                initialMenuLevel += 1
                itemId = GetMenuSubmenuIdString() & "_" & miData.ItemID.ToString & "_" & initialMenuLevel.ToString

                ' ***** UNORDERED LIST ITEM BEGIN ***** 
                sb.Append("<li ")
                sb.Append(GetUniqueElementIdString("unorderedlist_item"))
                sb.Append(GetElementNameString("unorderedlist_item"))
                sb.AppendLine(GetClassString("ekmenu_unorderedlist_item") & ">")

                ' A separator span goes before every item except the first.
                If firstItem Then
                    firstItem = False
                Else
                    sb.Append("<span ")
                    sb.Append(GetUniqueElementIdString("menu_seperator"))
                    sb.Append(GetElementNameString("menu_seperator"))
                    sb.AppendLine(GetClassString("ekmenu_menu_seperator") & ">")
                    sb.AppendLine("</span>")
                End If
                sb.Append("<div ")
                sb.Append(GetUniqueElementIdString("menu_level"))
                sb.Append(GetElementNameString("menu_level"))
                ' Top-level items get ekmenu_menu_level_0, because the root list is rendered
                ' before any ProcessMenuData call raises the depth.
                sb.AppendLine(GetClassString("ekmenu_menu_level_" & m_menuLevel.ToString) & ">")

                baseClassName = "ekmenu_link"
                ' Once any selection exists, only the item whose full id equals it is marked. So
                ' after the first match, no other item in the tree can become selected.
                If (m_SelectedMenuItem.Length <> 0) Then
                    If (itemId = m_SelectedMenuItem) Then
                        selected = True
                        Trace.AddInfo("Menu-Item Match Found: " & GetItemIdFromFullId(m_SelectedMenuItem) & " (Identified by ekmensel querystring parameter)")
                        Trace.AddInfo("Submenu Match Found: " & GetSubmenuIdFromFullId(m_SelectedMenuItem) & " (Identified by ekmensel querystring parameter)")
                    End If
                Else
                    ' The form id is checked before the content id. The query value must equal the
                    ' item id and must also appear as ekfrm= or id= in one of the item's links.
                    If (m_EkFrmId >= 0) AndAlso (m_EkFrmId = miData.ItemID) AndAlso (ValidateEitherLink(miData, "ekfrm", m_EkFrmId)) Then
                        selected = True
                        m_SelectedMenuItem = itemId
                        Trace.AddInfo("Menu-Item Match Found: ekfrm=" & m_EkFrmId.ToString & " (Menu Item Id matches querystring id - Form ID)")
                        Trace.AddInfo("Selected Items' Parent Menu Id: " & (GetSubmenuId()).ToString)
                    ElseIf (m_ContentId >= 0) AndAlso (m_ContentId = miData.ItemID) AndAlso (ValidateEitherLink(miData, "id", m_ContentId)) Then
                        selected = True
                        m_SelectedMenuItem = itemId
                        Trace.AddInfo("Menu-Item Match Found: id=" & m_ContentId.ToString & " (Menu Item Id matches querystring id - probably Content ID)")
                        Trace.AddInfo("Selected Items' Parent Menu Id: " & (GetSubmenuId()).ToString)
                    End If
                    ' Path matching runs only for content folders, and only when neither ekfrm nor
                    ' id gave a positive number. It is a case-insensitive substring test of the
                    ' item link, then the quick link, against the raw URL. It is skipped when the
                    ' URL ends with "/".
                    If Not (selected) AndAlso (m_EkFrmId <= 0) AndAlso (m_ContentId <= 0) AndAlso (miData.ItemType = Common.EkEnumeration.CMSMenuItemType.ContentFolder) AndAlso (m_enableSubmenuLinkPathMatching) AndAlso (m_querystringFilePath.Length > 0) Then
                        If Not (IsNothing(GetItemLink(miData))) AndAlso (GetItemLink(miData).Length > 0) AndAlso (GetItemLink(miData).ToLower.Contains(m_querystringFilePath.ToLower)) AndAlso _
                            (Not (m_querystringFilePath.EndsWith("/"))) Then
                            selected = True
                            m_SelectedMenuItem = itemId
                            Trace.AddInfo("Menu-Item Match Found: ItemLink=" & GetItemLink(miData) & " (URL file-name matches menu ItemLink)")
                            Trace.AddInfo("Selected Items' Parent Menu Id: " & (GetSubmenuId()).ToString)
                        End If
                        If Not (selected) AndAlso Not (IsNothing(GetQuickLink(miData))) AndAlso (GetQuickLink(miData).Length > 0) AndAlso (GetQuickLink(miData).ToLower.Contains(m_querystringFilePath.ToLower)) AndAlso _
                            (Not (m_querystringFilePath.EndsWith("/"))) Then
                            selected = True
                            m_SelectedMenuItem = itemId
                            Trace.AddInfo("Menu-Item Match Found: ItemQuickLink=" & GetQuickLink(miData) & " (URL file-name matches menu ItemQuickLink)")
                            Trace.AddInfo("Selected Items' Parent Menu Id: " & (GetSubmenuId()).ToString)
                        End If
                    End If
                End If

                ' Items without a Menu are leaves written as links. Items with one recurse.
                If (IsNothing(miData.Menu)) Then
                    If selected Then
                        baseClassName &= "_selected"
                    End If

                    Dim itemClickEventOnFocus As String = ""
                    Dim itemUrlStartJs As Boolean = GetItemLink(miData).IndexOf("javascript:void window.open") > -1

                    If itemUrlStartJs Then
                        itemClickEventOnFocus = GetItemLink(miData).Replace("javascript:void ", "")
                    End If
                    itemClickEvent = GetOnClickDblClickString("ekMenuEx.itemLinkClickHdlr(event);", itemClickEventOnFocus)
                    itemUrl = GetItemLink(miData).Replace("""", "'")
                    If itemUrl.IndexOf("javascript:void window.open") > -1 Then
                        itemUrl = "javascript://"
                    End If

                    ' Target codes: 1 gives _blank (not for commands), 2 gives _self, 3 gives
                    ' _parent, 4 gives _top, and anything else gives no target. The type-specific
                    ' cases below can override this with _blank when LaunchLinksInNewWindow is on.
                    itemTarget = ""
                    If (miData.ItemTarget = 1) And (miData.ItemType <> EkEnumeration.CMSMenuItemType.EctCommand) Then
                        itemTarget = "target=""_blank"""
                    ElseIf miData.ItemTarget = 3 Then
                        itemTarget = "target=""_parent"""
                    ElseIf miData.ItemTarget = 2 Then
                        itemTarget = "target=""_self"""
                    ElseIf miData.ItemTarget = 4 Then
                        itemTarget = "target=""_top"""
                    Else
                        itemTarget = ""
                    End If

                    Select Case miData.ItemType
                        Case Common.EkEnumeration.CMSMenuItemType.QuickLink
                            If LaunchLinksInNewWindow And (GetItemLink(miData).IndexOf("javascript:void window.open") = -1) Then
                                itemTarget = "target=""_blank"" "
                            End If
                            ' Links to downloadasset.aspx keep only their href, with no click
                            ' handler.
                            If itemUrl.ToLower.IndexOf("downloadasset.aspx") > -1 Then
                                itemClickEvent = ""
                            End If
                        Case Common.EkEnumeration.CMSMenuItemType.EctCommand
                            itemClickEvent = GetOnClickDblClickString(itemUrl, "")
                            itemUrl = "javascript://"
                            If LaunchLinksInNewWindow And (GetItemLink(miData).IndexOf("EkTbWebMenuPopUpWindow") = -1) And (GetItemLink(miData).IndexOf("javascript:void window.open") = -1) Then
                                itemTarget = "target=""_blank"" "
                            End If
                        Case Common.EkEnumeration.CMSMenuItemType.ContentFolder
                            itemClickEvent = ""
                            If LaunchLinksInNewWindow And (GetItemLink(miData).IndexOf("javascript:void window.open") = -1) Then
                                itemTarget = "target=""_blank"" "
                            End If
                        Case Common.EkEnumeration.CMSMenuItemType.LinkedFolder
                            ' A linked folder with a real URL gets no click handler. For "#"
                            ' combined with a window.open call, the itemLinkClickHdlr part is
                            ' removed so only the open call remains.
                            If Not (itemUrl.Equals("#")) Then
                                itemClickEvent = ""
                            Else
                                If (itemClickEvent.Contains("window.open") AndAlso itemClickEvent.Contains("ekMenuEx.itemLinkClickHdlr(event);")) Then
                                    itemClickEvent = itemClickEvent.Replace("ekMenuEx.itemLinkClickHdlr(event);", "")
                                End If
                            End If
                            If LaunchLinksInNewWindow And (GetItemLink(miData).IndexOf("javascript:void window.open") = -1) Then
                                itemTarget = "target=""_blank"" "
                            End If
                    End Select

                    sb.Append("<a " & itemClickEvent)
                    sb.Append(" id=""" & itemId & """ ")
                    sb.Append(GetElementNameString("link"))
                    sb.Append(GetClassString(baseClassName) & " href=""" & itemUrl & """ ")
                    If (m_508Compliant) Then
                        sb.Append(" title=""")
                        ' Titles containing "<" are left out of the title attribute, so only the
                        ' selected message is written there.
                        If miData.ItemTitle.IndexOf("<") < 0 Then
                            sb.Append(HttpUtility.HtmlAttributeEncode(miData.ItemTitle))
                        End If
                        sb.Append(GetAccessiblilitySelectedMessage(selected) & """ ")
                        sb.AppendLine(" tabindex=""0"" ")
                    End If
                    sb.Append(itemTarget & " >")
                    ' add background-image to the item's outer span element
                    If miData.ItemImage.Length <> 0 Then
                        sb.Append("<span style=""background-image: url(" + HttpUtility.HtmlAttributeEncode(miData.ItemImage) + ");"" " & GetClassString("ekmenu_linkimage"))

                        sb.Append(GetUniqueElementIdString("linkimage"))
                        sb.Append(GetElementNameString("linkimage"))
                        sb.Append("onmouseover=""this.className='ekmenu_linkimage" & IIf(selected, "_selected", "") & "_hover'"" ")
                        sb.Append("onmouseout=""this.className='ekmenu_linkimage" & IIf(selected, "_selected", "") & "'"" ")
                        sb.Append("></span>")
                        If Not (miData.ItemImageOverride) Then
                            sb.Append(miData.ItemTitle)
                        End If
                    Else
                        sb.Append(miData.ItemTitle)
                        If m_508Compliant Then
                            sb.Append(GetAccessiblilitySelectedMessage(selected, True))
                        End If
                    End If
                    sb.Append("</a>" & vbCrLf)
                Else
                    ' The child submenu is never passed as selected. ProcessMenuData leaves
                    ' m_SubmenuId pointing at that child.
                    sb.Append(ProcessMenuData(miData.Menu, False))
                    ' Restores m_SubmenuId to this list's submenu, which is the child's parent (0
                    ' for the menu root), so siblings rendered after it get the right ids.
                    If (miData.Menu.ParentID = GetMenuId()) Then
                        m_SubmenuId = 0
                    Else
                        m_SubmenuId = miData.Menu.ParentID
                    End If
                End If

                sb.AppendLine("</div>")
                ' ***** UNORDERED LIST ITEM END ***** 
                sb.AppendLine("</li>")
            Next

            ' ***** UNORDERED LIST END ***** 
            sb.AppendLine("</ul>")

            ' ***** SUBMENU_ITEMS END ***** 
            sb.AppendLine("</div>")
        End If

        ProcessMenuItemData = sb.ToString()
        sb = Nothing
    End Function
    ''' <summary>
    ''' Null links become "" and double quotes become apostrophes. Callers can then call string
    ''' methods on the result and embed it in double-quoted attributes.
    ''' </summary>
    Private Function GetItemLink(ByVal miData As Common.MenuItemData) As String
        Dim returnValue As String
        If Not (IsNothing(miData.ItemLink)) Then
            returnValue = miData.ItemLink.Replace("""", "'")
        Else
            returnValue = String.Empty
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Prefers the quick link and falls back to the main link.
    ''' </summary>
    Private Function GetQuickLink(ByVal miData As Common.MenuItemData) As String
        Dim returnValue As String
        If Not (IsNothing(miData.ItemQuickLink)) Then
            returnValue = miData.ItemQuickLink.Replace("""", "'")
        ElseIf Not (IsNothing(miData.ItemLink)) Then
            returnValue = miData.ItemLink.Replace("""", "'")
        Else
            returnValue = String.Empty
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' True when either the main link or the quick link carries keyName=itemId.
    ''' </summary>
    Private Function ValidateEitherLink(ByRef miData As Common.MenuItemData, ByVal keyName As String, ByVal itemId As Long) As Boolean
        Return (ValidateLink(GetItemLink(miData), keyName, itemId) OrElse ValidateLink(GetQuickLink(miData), keyName, itemId))
    End Function
    ''' <summary>
    ''' The key must follow "?", "&amp;" or ";", so "pageid=" does not satisfy "id=". Only the first
    ''' occurrence of the key is examined, and a link that starts with the key returns False because
    ''' the index must be above 0. Example: "page.aspx?id=42&amp;x=1" with "id" and 42 finds the key
    ''' after "?", and GetLongValue("42&amp;x=1") returns 42, so the result is True.
    ''' </summary>
    Private Function ValidateLink(ByVal menuLink As String, ByVal keyName As String, ByVal itemId As Long) As Boolean
        Dim returnValue As Boolean = False

        If Not (IsNothing(menuLink)) AndAlso (menuLink.Length <> 0) Then
            keyName &= "="
            Dim index As Integer = menuLink.IndexOf(keyName)
            If (index > 0) Then
                Dim delimiter As String = menuLink.Substring(index - 1, 1)
                If (delimiter = "?" Or delimiter = "&" Or delimiter = ";") Then
                    If (itemId >= 0) AndAlso (itemId = GetLongValue(menuLink.Substring(index + keyName.Length))) Then
                        returnValue = True
                    End If
                End If
            End If
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Returns the longest leading run that both EkFunctions.IsNumeric and Long.TryParse accept,
    ''' trying prefixes from the full length down to one character. "42&amp;x=1" gives 42, while
    ''' "abc", "" and Nothing give -1.
    ''' </summary>
    Private Function GetLongValue(ByVal stringVal As String) As Long
        Dim returnValue As Long = -1

        If Not (IsNothing(stringVal)) Then
            Dim i As Integer = stringVal.Length
            Dim tempLong As Long
            While (i > 0)
                If Common.EkFunctions.IsNumeric(stringVal.Substring(0, i)) AndAlso Long.TryParse(stringVal.Substring(0, i), tempLong) Then
                    returnValue = tempLong
                    Exit While
                End If
                i -= 1
            End While
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Emits a script that creates shared window-level arrays on first use and stores this menu's
    ''' settings under its control hash, so several menus on one page keep separate entries.
    ''' GetActiveMenuId is called here, so this must run after the item walk has recorded the
    ''' selection. The flags are written as the strings "true" and "false", not as booleans.
    ''' </summary>
    Private Function GetStartupJavascript() As String
        Dim sb As New Text.StringBuilder
        Dim startupMenuId As String = GetActiveMenuId()

        sb.AppendLine("<script language=""JavaScript"" type=""text/javascript"">")
        sb.AppendLine("if ((""undefined"" == typeof window.ekMenuEx_ekmenuArray)")
        sb.AppendLine(vbTab & "|| (null == window.ekMenuEx_ekmenuArray)) {")
        sb.AppendLine(vbTab & "window.ekMenuEx_ekmenuArray = new Array;")
        sb.AppendLine("}" & vbTab)
        ' Each menu appends its root id, for example "1a2b_12_0", to the page-wide list.
        sb.AppendLine("window.ekMenuEx_ekmenuArray[window.ekMenuEx_ekmenuArray.length] = """ & GetMenuSubmenuIdString(0) & """;")
        sb.AppendLine("if ((""undefined"" == typeof window.ekMenuEx_startupSubmenuBranchId)")
        sb.AppendLine(vbTab & "|| (null == window.ekMenuEx_startupSubmenuBranchId)) {")
        sb.AppendLine(vbTab & "window.ekMenuEx_startupSubmenuBranchId = new Array;")
        sb.AppendLine("}" & vbTab)
        ' With EnableSmartOpen off, the startup branch is an empty string.
        sb.AppendLine("window.ekMenuEx_startupSubmenuBranchId[""" & GetControlHashCode() & """] = """ & IIf(EnableSmartOpen, HttpUtility.JavaScriptStringEncode(startupMenuId), "") & """;")
        sb.AppendLine("if ((""undefined"" == typeof window.ekMenuEx_autoCollapseBranches)")
        sb.AppendLine(vbTab & "|| (null == window.ekMenuEx_autoCollapseBranches)) {")
        sb.AppendLine(vbTab & "window.ekMenuEx_autoCollapseBranches = new Array;")
        sb.AppendLine("}" & vbTab)
        sb.AppendLine("window.ekMenuEx_autoCollapseBranches[""" & GetControlHashCode() & """] = """ & IIf(m_autoCollapseBranches, "true", "false") & """;")
        sb.AppendLine("if ((""undefined"" == typeof window.ekMenuEx_startCollapsed)")
        sb.AppendLine(vbTab & "|| (null == window.ekMenuEx_startCollapsed)) {")
        sb.AppendLine(vbTab & "window.ekMenuEx_startCollapsed = new Array;")
        sb.AppendLine("}" & vbTab)
        sb.AppendLine("window.ekMenuEx_startCollapsed[""" & GetControlHashCode() & """] = """ & IIf(m_startCollapsed, "true", "false") & """;")
        sb.AppendLine("if ((""undefined"" == typeof window.ekMenuEx_startWithRootFolderCollapsed)")
        sb.AppendLine(vbTab & "|| (null == window.ekMenuEx_startWithRootFolderCollapsed)) {")
        sb.AppendLine(vbTab & "window.ekMenuEx_startWithRootFolderCollapsed = new Array;")
        sb.AppendLine("}" & vbTab)
        sb.AppendLine("window.ekMenuEx_startWithRootFolderCollapsed[""" & GetControlHashCode() & """] = """ & IIf(m_startWithRootFolderCollapsed, "true", "false") & """;")
        sb.AppendLine("</script>")
        GetStartupJavascript = sb.ToString()
    End Function
    ''' <summary>
    ''' Reduces a path to a class name. Directories (either slash) and the last extension are
    ''' removed, and spaces and dots become underscores. Example: "css/My Menu.v2.css" becomes "My
    ''' Menu.v2.css", then "My Menu.v2", then "My_Menu_v2".
    ''' </summary>
    Private Function ParseCssFileName(ByVal styleSheetPath As String) As String
        Dim fileName As String = styleSheetPath
        Dim nameIndex As Integer

        If Not (fileName.Length = 0) Then
            nameIndex = fileName.LastIndexOf("/")
            If (nameIndex >= 0) AndAlso (nameIndex < fileName.Length) Then
                fileName = fileName.Substring(nameIndex + 1)
            End If
            nameIndex = fileName.LastIndexOf("\")
            If (nameIndex >= 0) AndAlso (nameIndex < fileName.Length) Then
                fileName = fileName.Substring(nameIndex + 1)
            End If
            nameIndex = fileName.LastIndexOf(".")
            If (nameIndex >= 0) Then
                fileName = fileName.Substring(0, nameIndex)
            End If
            fileName = fileName.Replace(" ", "_")
            fileName = fileName.Replace(".", "_")
        End If

        Return fileName
    End Function
    ''' <summary>
    ''' Opens two divs that GetMenuFooter closes: the wrapper with the class derived from the
    ''' stylesheet, and the ekmenu div. An empty path falls back to the first built-in name, giving
    ''' the class "shuttermenu_workarea_vista". It also records m_wrappingClassName, which scopes
    ''' the noscript rule below.
    ''' </summary>
    Private Function GetMenuHeader(ByVal styleSheetPath As String) As String
        Dim sb As New Text.StringBuilder

        If (styleSheetPath = "") Then
            styleSheetPath = m_SmartMenuStyles(0).ToString
        End If
        sb.Append("<div ")
        If (styleSheetPath.Length <> 0) Then
            m_wrappingClassName = ParseCssFileName(styleSheetPath)
            sb.AppendLine(GetClassString(m_wrappingClassName) & ">")
        Else
            m_wrappingClassName = ""
            sb.AppendLine(">")
        End If

        sb.AppendLine("<!-- Jallavik SmartMenu Menu " & GetMenuId().ToString & ", Block Begins -->")
        ' Built-in names are placed under the application's csslib/smartmenu folder. Anything else
        ' is prefixed with SitePath.
        If (IsBuiltinStylesheet(styleSheetPath)) Then
            styleSheetPath = AppPath & "csslib/smartmenu/" & styleSheetPath
        Else
            styleSheetPath = SitePath & styleSheetPath
        End If

        ' Start Menu
        ' ***** MENU BEGIN ***** 
        sb.Append("<div ")
        sb.Append(GetElementIdString("ekmenu"))
        sb.Append(GetElementNameString("ekmenu"))
        If (m_enableMouseOverPopUp) Then
            sb.Append(GetOnMouseOverString("ekMenuEx.mouseIn(event);"))
            sb.Append(GetOnMouseOutString("ekMenuEx.mouseOut(event);"))
        End If
        sb.AppendLine(GetClassString("ekmenu") & ">")

        ' With accessibility on, a noscript style shows the collapsed lists, and a skip link jumps
        ' to the "menuN_end" anchor that GetMenuFooter writes.
        If (m_508Compliant) Then
            sb.AppendLine("<noscript>")
            sb.AppendLine("    <!-- Show the menus' contents if Javascript is disabled -->")
            sb.AppendLine("    <style type=""text/css"">")
            sb.AppendLine("        " & IIf(m_wrappingClassName.Length > 0, "." & m_wrappingClassName & " ", "") & ".ekmenu_submenu_items_hidden { ")
            sb.AppendLine("            display: block; ")
            sb.AppendLine("        } ")
            sb.AppendLine("    </style>")
            sb.AppendLine("</noscript>")
            sb.Append("<div ")
            sb.Append(GetElementIdString("menu_start"))
            sb.Append(GetElementNameString("menu_start"))
            sb.AppendLine(GetClassString("ekmenu_start") & ">")
            If (m_enable508NavigationHeadings) Then
                sb.Append("  <h2 ")
                sb.Append(GetElementIdString("accessible_menu_startheading"))
                sb.Append(GetElementNameString("accessible_menu_startheading"))
                sb.AppendLine(GetClassString("ekmenu_accessible_menu_startheading") & ">")
            End If
            sb.Append("    <a ")
            sb.Append(GetElementIdString("accessible_menu_startlink"))
            sb.Append(GetElementNameString("accessible_menu_startlink"))
            sb.Append(GetClassString("ekmenu_accessible_menu_startlink"))
            sb.AppendLine(" tabindex=""0"" href=""#menu" & GetMenuId().ToString & "_end"">Menu " & GetMenuId().ToString & " Begins - Skip Menu</a>")
            If (m_enable508NavigationHeadings) Then
                sb.AppendLine("  </h2>")
            End If
            sb.AppendLine("</div>")
        End If
        GetMenuHeader = sb.ToString()
        sb = Nothing
    End Function
    ''' <summary>
    ''' Closes the ekmenu and wrapper divs opened by GetMenuHeader, with the startup script between
    ''' them. The accessible end anchor's name matches the header's skip link, for example
    ''' "menu12_end".
    ''' </summary>
    Private Function GetMenuFooter() As String
        Dim sb As New Text.StringBuilder

        If (m_508Compliant) Then
            sb.Append("<div ")
            sb.Append(GetElementIdString("menu_end"))
            sb.Append(GetElementNameString("menu_end"))
            sb.AppendLine(GetClassString("ekmenu_end") & ">")
            sb.AppendLine("  <a ")
            sb.Append(GetElementIdString("accessible_menu_endlink"))
            sb.Append(GetClassString("ekmenu_accessible_menu_endlink"))
            sb.AppendLine(" name=""menu" & GetMenuId().ToString & "_end"" >Menu " & GetMenuId().ToString & " Ends</a>")

            sb.AppendLine("</div>")
        End If

        ' ***** SUBMENU END ***** 
        sb.AppendLine("</div>")

        ' ***** MENU END ***** 
        sb.AppendLine(GetStartupJavascript())
        sb.AppendLine("<!-- Jallavik SmartMenu Menu " & GetMenuId().ToString & ", Block Ends -->")
        sb.AppendLine("</div>")

        GetMenuFooter = sb.ToString()
        sb = Nothing
    End Function
    ''' <summary>
    ''' Returns text only when accessibility is on and the item is selected. The wrapped form puts
    ''' the message in a span with the ekmenu_accessibility_hidden_text class.
    ''' </summary>
    Private Function GetAccessiblilitySelectedMessage(ByVal selected As Boolean, Optional ByVal wrappedHiddenSpan As Boolean = False) As String
        Dim message As String = ""
        If (m_508Compliant) Then
            If selected Then
                If wrappedHiddenSpan Then
                    message = "<span " & GetElementNameString("accessibility_selected_hidden_text") & GetClassString("ekmenu_accessibility_hidden_text") & ">" & m_accessibilitySelectedMessage & "</span>"
                Else
                    message = m_accessibilitySelectedMessage
                End If
            End If
        End If
        Return message
    End Function
    ''' <summary>
    ''' Compares the whole argument case-insensitively with each built-in name. "TreeMenuEx.css"
    ''' matches, but a path such as "css/treemenuex.css" does not.
    ''' </summary>
    Public Function IsBuiltinStylesheet(ByVal styleSheet As String) As Boolean
        Dim isBuiltin As Boolean = False
        Dim template As String = ""

        For Each template In m_SmartMenuStyles
            If (styleSheet.ToLower = template.ToLower) Then
                isBuiltin = True
                Exit For
            End If
        Next
        Return isBuiltin
    End Function
    ''' <summary>
    ''' ekmensel may hold comma-separated ids for several menus. The first segment containing
    ''' "menuId_" (for example "12_") is returned whole, or "" when none does.
    ''' </summary>
    Private Function GetParmForThisMenu(ByVal queryStringParm As String) As String
        Dim returnValue As String = ""
        Dim menuparmArray() As String
        Dim index As Integer
        Dim menuMatchingString As String = GetMenuId().ToString & m_EkIdSubmenuDelimiter

        If Not (IsNothing(queryStringParm)) AndAlso (queryStringParm.Length <> 0) Then
            ' The querystring is filled.
            menuparmArray = queryStringParm.Split(",")
            For index = 0 To (menuparmArray.Length - 1)
                If menuparmArray(index).Contains(menuMatchingString) Then
                    returnValue = menuparmArray(index)
                    Exit For
                End If
            Next
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Case-insensitive. It finds the first "itemid=" and compares the number after it, so
    ''' "linkit.aspx?itemid=57&amp;..." matches 57. Returns False when there is no itemid.
    ''' </summary>
    Private Function DoesLinkitMatch(ByVal link As String, ByVal itemId As Long) As Boolean
        Dim returnValue As Boolean = False
        Dim tempString As String = link.ToLowerInvariant
        Dim startFlag As String = "itemid="
        Dim startIndex As Integer

        startIndex = tempString.IndexOf(startFlag)
        If startIndex >= 0 Then
            startIndex += startFlag.Length
            tempString = tempString.Substring(startIndex)
            If (itemId >= 0) AndAlso (itemId = GetLongValue(tempString)) Then
                returnValue = True
            End If
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Templates come from the per-render hashtable. On a miss they come from
    ''' GetMenuAssociatedTemplates, with outer semicolons trimmed, and are stored in the hashtable.
    ''' The submenu matches when the lower-cased raw URL contains any non-empty entry, and the first
    ''' match is written to m_templateAssociationDetails. Example: "a.aspx;b.aspx" matches a request
    ''' for "/site/b.aspx?id=3".
    ''' </summary>
    Private Function DoesSubmenuTemplateMatch(ByVal submenuId As Long) As Boolean
        Dim returnValue As Boolean = False
        Dim templates As String = ""
        Dim template As String = ""

        If (m_enableSubmenuTemplateMatching) Then
            If m_submenuTemplateAssociations.Contains(submenuId) Then
                templates = m_submenuTemplateAssociations(submenuId).ToString
            Else
                templates = GetMenuAssociatedTemplates(submenuId).ToLower
                ' remove trailing semicolons
                templates = templates.Trim(";"c)
                m_submenuTemplateAssociations.Add(submenuId, templates)
            End If
            If templates.Length > 0 Then
                ' templates variable set in above ("If m_submenuTemplateAssociations.Contains(submenuId) Then..." statement)
                Dim templateArray() As String = templates.Split(";")
                For Each template In templateArray
                    If (template.Length > 0) AndAlso (m_querystringFilePath.Length > 0) AndAlso (m_querystringFilePath.ToLower.Contains(template)) Then
                        returnValue = True
                        m_templateAssociationDetails = "URL file-name matches Template Association: " & template
                        Exit For
                    End If
                Next
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Resets every per-render field, because the object is reused across GetSmartMenu calls, then
    ''' reads the request's raw URL and query parameters. An ekmensel value is used only when it
    ''' contains this control's hash prefix. Without one, the first numeric value among ekfrm, id
    ''' and pageid, in that order, sets the form or content id.
    ''' </summary>
    Private Sub InitializeMenu(ByVal md As Common.MenuData)
        m_rootLevel = True
        m_idCounter = 0
        m_SubmenuId = 0

        m_EkFrmId = -1
        m_ContentId = -1
        m_SelectedMenuItem = ""
        m_querystringFilePath = ""
        m_buttonFilePathMatchId = -1
        m_templateMatchId = -1
        m_editButtonRendered = False
        m_submenuTemplateAssociations = New Hashtable
        m_menuLevel = 0

        ' With the root folder shown expanded, the first child list is rendered open.
        If (ShowRootFolder) Then
            m_openChildMenuFlag = Not m_startWithRootFolderCollapsed
        End If

        If EkFunctions.IsContextValid AndAlso Not (IsNothing(HttpContext.Current.Request.RawUrl)) AndAlso HttpContext.Current.Request.RawUrl.Length > 0 Then
            m_querystringFilePath = HttpContext.Current.Request.RawUrl
        End If

        Dim query As String = ""
        Dim pathAndQuery As String = ""
        Dim queryParms As Specialized.NameValueCollection = New Specialized.NameValueCollection()

        If EkFunctions.IsContextValid AndAlso Not (IsNothing(HttpContext.Current.Request)) AndAlso Not (IsNothing(HttpContext.Current.Request.Url)) Then
            pathAndQuery = HttpContext.Current.Request.Url.PathAndQuery
            ' The leading "?" is trimmed before parsing.
            query = HttpContext.Current.Request.Url.Query.Trim("?"c)
            queryParms = HttpUtility.ParseQueryString(query)
            Trace.AddInfo("PathAndQuery: " & pathAndQuery)
            Trace.AddInfo("Query: " & query)
        End If

        If Not (IsNothing(queryParms.Item("ekmensel"))) AndAlso (queryParms.Item("ekmensel").IndexOf(GetHashPrefix) >= 0) Then
            m_SelectedMenuItem = GetParmForThisMenu(queryParms.Item("ekmensel"))
            Trace.AddInfo("using ekmensel: " & queryParms.Item("ekmensel"))
            Trace.AddInfo(" Control ID hash: " & GetHashCodeFromFullId(m_SelectedMenuItem))
            Trace.AddInfo(" Menu Id: " & GetMenuIdFromFullId(m_SelectedMenuItem))
            Trace.AddInfo(" Submenu Id: " & GetSubmenuIdFromFullId(m_SelectedMenuItem))
            Trace.AddInfo(" Menu Item Id: " & GetItemIdFromFullId(m_SelectedMenuItem))
        End If

        If (m_SelectedMenuItem.Length = 0) Then
            If Not (IsNothing(queryParms.Item("ekfrm"))) AndAlso Common.EkFunctions.IsNumeric(queryParms.Item("ekfrm")) Then
                m_EkFrmId = Convert.ToInt64(queryParms.Item("ekfrm"))
                Trace.AddInfo("Form Id (ekfrm): " & m_EkFrmId.ToString)
                Return
            ElseIf Not (IsNothing(queryParms.Item("id"))) AndAlso Common.EkFunctions.IsNumeric(queryParms.Item("id")) Then
                m_ContentId = Convert.ToInt64(queryParms.Item("id"))
                Trace.AddInfo("Content Id (id): " & m_ContentId.ToString)
                Return
            ElseIf Common.EkFunctions.IsNumeric(queryParms.Item("pageid")) Then
                m_ContentId = Convert.ToInt64(queryParms.Item("pageid"))
                Trace.AddInfo("Pagebuilder Content Id (pageid): " & m_ContentId.ToString)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The result is cached per menu and id in the application cache. On any exception, the error
    ''' is logged and -1 is returned, which GetActiveMenuId treats as no match.
    ''' </summary>
    Private Function GetActiveSubmenuId(ByVal menuId As Long, ByVal contentId As Long) As Long
        Try
            Dim identifier As String = "JallavikSmartMenu_ActiveSubmenuId_" & menuId.ToString & "_" & contentId.ToString
            Dim returnValue As Long = 0
            Dim cacheValue As Object = GetCache(identifier)
            If (cacheValue IsNot Nothing) Then
                ' The cached Object is converted to Long on assignment.
                returnValue = cacheValue
            Else
                returnValue = EkContentRef.GetActiveSubmenuId(menuId, contentId)
                PutCache(identifier, returnValue)
            End If
            Return returnValue
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
        ' error condition
        Return -1
    End Function
    ''' <summary>
    ''' Lower-cases the database result before caching, so cached and fresh values have the same
    ''' form. Errors are logged and give "".
    ''' </summary>
    Private Function GetMenuAssociatedTemplates(ByVal menuId As Long) As String
        Try
            Dim identifier As String = "JallavikSmartMenu_AssociatedTemplates_" & menuId.ToString
            ' CType to String yields Nothing on a cache miss, which triggers the load below.
            Dim templates As String = CType(GetCache(identifier), String)
            If (templates Is Nothing) Then
                templates = EkContentRef.GetMenuAssociatedTemplates(menuId).ToLower
                PutCache(identifier, templates)
            End If
            Return templates
        Catch ex As Exception
            EkException.LogException(ex, EventLogEntryType.Error)
        End Try
        Return String.Empty
    End Function

#End Region

#Region "Properties"

#Region "Menubuilder Properties"

    Public Property CacheInterval() As Double
        Get
            Return m_cacheInterval
        End Get
        Set(ByVal value As Double)
            m_cacheInterval = value
        End Set
    End Property
    ''' <summary>
    ''' Reads only at run time, with a positive CacheInterval, outside preview and with a valid HTTP
    ''' context. Otherwise it returns Nothing, which callers treat as a miss.
    ''' </summary>
    Private Function GetCache(ByVal identifier As String) As Object
        Dim obj As Object = Nothing
        If ((Me.RunTime) AndAlso (Me.CacheInterval > 0) AndAlso (Not (Me.CmsPreview)) AndAlso (Jallavik.Cms.Common.EkFunctions.IsContextValid)) Then
            obj = HttpContext.Current.Cache.Get(identifier)
        End If
        Return obj
    End Function
    ''' <summary>
    ''' Writes only when the ek_CacheControls app setting is "1", in addition to the run-time,
    ''' interval, preview and context checks. Entries expire at an absolute time CacheInterval
    ''' seconds after insertion, with no sliding renewal.
    ''' </summary>
    Private Function PutCache(ByVal identifier As String, ByRef obj As Object) As Boolean
        Dim bValue As Boolean = False
        If ((Me.RunTime) AndAlso (System.Configuration.ConfigurationManager.AppSettings.Count > 0) AndAlso (System.Configuration.ConfigurationManager.AppSettings("ek_CacheControls") = "1") AndAlso (Me.CacheInterval >= 0) AndAlso (Not (Me.CmsPreview)) AndAlso (Jallavik.Cms.Common.EkFunctions.IsContextValid)) Then
            HttpContext.Current.Cache.Insert(identifier, obj, Nothing, System.DateTime.UtcNow.AddSeconds(Me.CacheInterval), Cache.NoSlidingExpiration)
            bValue = True
        End If
        Return bValue
    End Function
    Private Function RunTime() As Boolean
        Return (Me.DesignTime() = False)
    End Function
    ''' <summary>
    ''' An empty appSettings section counts as design time.
    ''' </summary>
    Private Function DesignTime() As Boolean
        Return (System.Configuration.ConfigurationManager.AppSettings.Count = 0)
    End Function

    Private Function LoggedIn() As Boolean
        Return (Me.RequestInformationRef.UserId > 0)
    End Function
    ''' <summary>
    ''' Anonymous users share the key "0". Each logged-in user gets separately cached markup.
    ''' </summary>
    Private Function UserCacheKey() As String
        Dim sValue As String
        If (Me.LoggedIn) Then
            sValue = (Me.RequestInformationRef.UserId)
        Else
            sValue = "0"
        End If
        Return sValue
    End Function
    ''' <summary>
    ''' The markup key combines control hash, menu id, content language, user, resolved stylesheet
    ''' path, four display flags and the request's path and query. Because selection depends on the
    ''' URL, each URL gets its own cached copy.
    ''' </summary>
    Private Function GetMarkupCacheId(ByVal styleSheetPath As String) As String
        Dim cacheKey As String = "SmartMenu_Markup_" & m_ServerControlIdHashCode & "_" & GetMenuId.ToString & "_" & ContentLanguage.ToString & "_" & UserCacheKey() & _
        "_" & FixRelativePath(styleSheetPath) & "_" & GetBoolString(AutoCollapseBranches) & "_" & GetBoolString(StartCollapsed) & "_" & GetBoolString(EnableSmartOpen) & "_" & GetBoolString(m_enableMouseOverPopUp)
        If EkFunctions.IsContextValid AndAlso Not (IsNothing(HttpContext.Current.Request)) AndAlso Not (IsNothing(HttpContext.Current.Request.Url)) Then
            cacheKey &= "_" & HttpContext.Current.Request.Url.PathAndQuery
        Else
            cacheKey &= "_nullrequest"
        End If
        Return cacheKey
    End Function
    ''' <summary>
    ''' These helpers split a full id on "_" and take a segment by position. For "1a2b_12_34_567_2"
    ''' they give 1a2b, 12, 34, 567 and 2. With too few segments, the whole input is returned
    ''' instead.
    ''' </summary>
    Private Function GetHashCodeFromFullId(ByVal fullId As String) As String
        Dim returnValue As String = ""
        Dim itemIdParts() As String = fullId.Split("_")
        If (itemIdParts.Length >= 1) Then
            returnValue = itemIdParts(0)
        Else
            returnValue = fullId
        End If
        Return returnValue
    End Function
    Private Function GetMenuIdFromFullId(ByVal fullId As String) As String
        Dim returnValue As String = ""
        Dim itemIdParts() As String = fullId.Split("_")
        If (itemIdParts.Length >= 2) Then
            returnValue = itemIdParts(1)
        Else
            returnValue = fullId
        End If
        Return returnValue
    End Function
    Private Function GetSubmenuIdFromFullId(ByVal fullId As String) As String
        Dim returnValue As String = ""
        Dim itemIdParts() As String = fullId.Split("_")
        If (itemIdParts.Length >= 3) Then
            returnValue = itemIdParts(2)
        Else
            returnValue = fullId
        End If
        Return returnValue
    End Function
    Private Function GetItemIdFromFullId(ByVal fullId As String) As String
        Dim returnValue As String = ""
        Dim itemIdParts() As String = fullId.Split("_")
        If (itemIdParts.Length >= 4) Then
            returnValue = itemIdParts(3)
        Else
            returnValue = fullId
        End If
        Return returnValue
    End Function
    Private Function GetItemUniqueIdFromFullId(ByVal fullId As String) As String
        Dim returnValue As String = ""
        Dim itemIdParts() As String = fullId.Split("_")
        If (itemIdParts.Length >= 5) Then
            returnValue = itemIdParts(4)
        Else
            returnValue = fullId
        End If
        Return returnValue
    End Function
    Private Function GetBoolString(ByVal flag As Boolean) As String
        Return IIf(flag, "true", "false")
    End Function

    ''' <summary>
    ''' Converts an Http file path to an absolute form that starts with a forward slash '/'
    ''' </summary>
    ''' <param name="fileName">(<see cref="System.String"></see>) path to convert to an absolute relative form</param>
    ''' <returns>(<see cref="System.String"></see>) absolute relative path</returns>
    Public Function FixRelativePath(ByVal fileName As String) As String
        Dim returnPath As String = ""
        Dim requestPath As String = ""

        If EkFunctions.IsContextValid Then
            requestPath = HttpContext.Current.Request.FilePath
        End If

        Dim appPath As String = ""

        ' Handles three forms. A leading "/" is kept. A leading "~" is replaced by the application
        ' path, with doubled slashes collapsed, so "/app" with "~/m.css" gives "/app/m.css".
        ' Anything else is joined to the request's folder, so request "/site/pages/a.aspx" with
        ' "css/m.css" gives "/site/pages/css/m.css". Empty input returns "".
        If fileName.Length > 0 Then
            If fileName.StartsWith("/") Then
                returnPath = fileName
            ElseIf fileName.StartsWith("~") AndAlso EkFunctions.IsContextValid Then
                appPath = HttpContext.Current.Request.ApplicationPath
                ' The slash is added only for forms like "~m.css", so "/app" with "~m.css" gives
                ' "/app/m.css".
                If Not appPath.EndsWith("/") AndAlso Not fileName.StartsWith("~/") Then
                    appPath &= "/"
                End If

                returnPath = fileName.Replace("~", appPath).Replace("//", "/")
            Else
                If Not (requestPath.EndsWith("/")) Then
                    If requestPath.Contains("/") Then
                        requestPath = requestPath.Substring(0, requestPath.LastIndexOf("/") + 1)
                    Else
                        requestPath &= "/"
                    End If
                End If
                returnPath = requestPath & fileName
            End If
        End If
        Return returnPath
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Setting the id also recomputes the hex hash used in every element id and script key. An
    ''' empty id clears the hash.
    ''' </summary>
    Public Property ControlID() As String
        Get
            Return m_ServerControlId
        End Get
        Set(ByVal value As String)
            m_ServerControlId = value
            If (m_ServerControlId.Length > 0) Then
                ' Negative hash codes come out as two's-complement hex, without a minus sign.
                m_ServerControlIdHashCode = Convert.ToString(m_ServerControlId.GetHashCode(), 16).ToString()
            Else
                m_ServerControlIdHashCode = ""
            End If
        End Set
    End Property
    Public Property EnableSmartOpen() As Boolean
        Get
            Return m_enableSmartOpen
        End Get
        Set(ByVal value As Boolean)
            m_enableSmartOpen = value
        End Set
    End Property
    Public Property ShowRootFolder() As Boolean
        Get
            Return m_showRootFolder
        End Get
        Set(ByVal value As Boolean)
            m_showRootFolder = value
        End Set
    End Property
    Public Property StartWithRootFolderCollapsed() As Boolean
        Get
            Return m_startWithRootFolderCollapsed
        End Get
        Set(ByVal value As Boolean)
            m_startWithRootFolderCollapsed = value
        End Set
    End Property
    Public Property AutoCollapseBranches() As Boolean
        Get
            Return m_autoCollapseBranches
        End Get
        Set(ByVal value As Boolean)
            m_autoCollapseBranches = value
        End Set
    End Property
    Public Property StartCollapsed() As Boolean
        Get
            Return m_startCollapsed
        End Get
        Set(ByVal value As Boolean)
            m_startCollapsed = value
        End Set
    End Property
    Public Property LaunchLinksInNewWindow() As Boolean
        Get
            Return m_launchLinksInNewWindow
        End Get
        Set(ByVal value As Boolean)
            m_launchLinksInNewWindow = value
        End Set
    End Property
    Public Property Enable508Compliance() As Boolean
        Get
            Return m_508Compliant
        End Get
        Set(ByVal value As Boolean)
            m_508Compliant = value
        End Set
    End Property
    Public Property Enable508NavigationHeadings() As Boolean
        Get
            Return m_enable508NavigationHeadings
        End Get
        Set(ByVal value As Boolean)
            m_enable508NavigationHeadings = value
        End Set
    End Property
    Public Property Accessible_SelectedMessage() As String
        Get
            Return m_accessibilitySelectedMessage
        End Get
        Set(ByVal value As String)
            m_accessibilitySelectedMessage = value
        End Set
    End Property
    Public Property EnableMouseOverPopUp() As Boolean
        Get
            Return m_enableMouseOverPopUp
        End Get
        Set(ByVal value As Boolean)
            m_enableMouseOverPopUp = value
        End Set
    End Property
    Public Property EnableSubmenuLinkPathMatching() As Boolean
        Get
            Return m_enableSubmenuLinkPathMatching
        End Get
        Set(ByVal value As Boolean)
            m_enableSubmenuLinkPathMatching = value
        End Set
    End Property
    Public Property SingleEditButton() As Boolean
        Get
            Return m_singleEditButton
        End Get
        Set(ByVal value As Boolean)
            m_singleEditButton = value
        End Set
    End Property
    Public Property EnableSubmenuTemplateMatching() As Boolean
        Get
            Return m_enableSubmenuTemplateMatching
        End Get
        Set(ByVal value As Boolean)
            m_enableSubmenuTemplateMatching = value
        End Set
    End Property
    Public Property LogInfo() As Boolean
        Get
            Return m_logInfo
        End Get
        Set(ByVal value As Boolean)
            m_logInfo = value
        End Set
    End Property
    ''' <summary>
    ''' Created on first use with the current LogInfo value. Changing LogInfo later does not affect
    ''' a tracer that already exists.
    ''' </summary>
    Private ReadOnly Property Trace() As MenuTracing
        Get
            If (m_trace Is Nothing) Then
                m_trace = New MenuTracing("SmartMenu (ControlID: " & ControlID & ")")
                m_trace.Enabled = LogInfo
            End If
            Return m_trace
        End Get
    End Property

#End Region

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Primary method for rendering an Jallavik Smart Menu
    ''' </summary>
    ''' <param name="md"><see cref="Jallavik.Cms.Common.MenuData"></see></param>
    ''' <param name="styleSheetPath">(<see cref="System.String"></see>) path to or name of a stylesheet file containing the CSS wrapped css class names</param>
    ''' <returns>(<see cref="System.String"></see>) an Jallavik Smart Menu</returns>
    Public Function GetSmartMenu(ByVal md As Common.MenuData, ByVal styleSheetPath As String) As String
        Dim returnValue As String = String.Empty
        Dim cacheId As String

        ' Renders only when the menu has items and its first item has a submenu with items. In
        ' every other case, including a menu id that is not positive, the result is "".
        If Not (IsNothing(md)) AndAlso (md.Item.Length > 0) AndAlso Not (IsNothing(md.Item(0).Menu.Item)) AndAlso (md.Item(0).Menu.Item.Length > 0) Then
            m_MenuId = md.ID
            If (m_MenuId > 0) Then
                cacheId = GetMarkupCacheId(styleSheetPath)
                returnValue = CType(GetCache(cacheId), String)
                ' A cached copy is returned unchanged. Otherwise the order below matters:
                ' InitializeMenu resets m_SubmenuId and the selection state, the walk records the
                ' selection, and the footer's script reads it.
                If String.IsNullOrEmpty(returnValue) Then
                    Dim sb As New Text.StringBuilder
                    ' ***** MENU BEGIN ***** 
                    InitializeMenu(md)
                    '############ Creates the start of the menu
                    sb.Append(GetMenuHeader(styleSheetPath))
                    Trace.AddInfo("-------------------------------------------")
                    Trace.AddInfo("Searching menu for matches:")
                    ' With ShowRootFolder, the top-level items themselves are rendered. Otherwise
                    ' rendering starts at the children of the first item.
                    If ShowRootFolder Then
                        sb.Append(ProcessMenuItemData(md.Item, GetMenuSubmenuIdString(0)))
                    Else
                        sb.Append(ProcessMenuItemData(md.Item(0).Menu.Item, GetMenuSubmenuIdString(0)))
                    End If
                    sb.Append(GetMenuFooter())
                    Trace.AddInfo("-------------------------------------------")
                    ' Trace lines gathered during the render are flushed to the event log here.
                    Trace.WriteToEventLog()
                    returnValue = sb.ToString()
                    ' Cache the SmartMenu_Markup_*
                    PutCache(cacheId, returnValue)
                    sb = Nothing
                End If
            End If
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Loads menu data through EkContentRef, honouring preview mode. Count is 1 when data came back
    ''' and 0 otherwise.
    ''' </summary>
    Public Function GetEcmMenu(ByVal MenuID As Long) As MenuDataResult
        Try
            Dim MenuContent As New MenuDataResult()
            MenuContent.Item = Me.EkContentRef.GetNextGenMenuDSByID(MenuID, Me.CmsPreview)
            If MenuContent.Item Is Nothing Then
                MenuContent.Count = 0
            Else
                MenuContent.Count = 1
            End If
            Return MenuContent
        Catch ex As System.Exception
            EkException.LogException(ex, EventLogEntryType.Error)
            Dim err As New MenuDataResult()

            err.Count = 0
            ' Integer.TryParse stores 0 when the message is not a number.
            Integer.TryParse(ex.Message, err.ErrorCode)
            Return err
        End Try
    End Function

#End Region

#Region "Helper Classes"
    ''' <summary>
    ''' Result type of GetEcmMenu: the menu data plus the inherited result fields.
    ''' </summary>
    Public Class MenuDataResult
        Inherits Common.Result
        Public Item As Common.MenuData
    End Class
#End Region
End Class
