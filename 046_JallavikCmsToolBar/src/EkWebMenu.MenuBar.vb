' Builds the toolbar buttons of a web menu and renders them as HTML anchors, table cells, list
' items or a JSON array. EkTbGetGenericButtons appends workarea, logout and border-toggle buttons
' to ObjectInformation, choosing between a URL plus OnClick handler when IsUXEnabled is set and an
' inline javascript popup EventCommand when it is not. EkTbGetMenuBar then walks the button array
' and passes each enabled button to EkTbCreateButton, EkTbCreateButtonList or BuildMenuItem,
' depending on the requested output type. It also fills m_membershipButtonBar for content and
' list-summary views, and it increments ExpressCounter on each call.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Settings.UserInterface
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo.MenuItemModel
Imports Jallavik.Cms.Framework.User
Imports System.Collections.ObjectModel
Imports System.Web

Partial Public Class EkWebMenu



    '# Create collection of buttons typically seen at the left side of the menu.
    Private Sub EkTbGetGenericButtons()
        Dim uxBtn As EkWebMenuButton
        EkTbAnalyticsConfig()

        uxBtn = New EkWebMenuButton
        uxBtn.Enabled = True
        uxBtn.Icon = m_buttonIcons.Workarea
        uxBtn.AltText = m_refMsg.GetMessage("workarea page title")

        ' An empty folder path links to the root folder, id 0. Otherwise the link carries
        ' ContentNav and the folder id, joined with "&amp;", which BuildMenuItem decodes for JSON
        ' output.
        If (g_folderPath = "") Then
            If (IsUXEnabled) Then
                ' New way of doing things.
                uxBtn.Href = g_appPath & "workarea.aspx?page=content.aspx&action=ViewContentByCategory&folder_id=0&LangType=" & m_RequestInfo.ContentLanguage
                ' In UX mode the button gets an Href and an OnClick handler. The legacy branch
                ' below instead puts the whole action in EventCommand as a popup call sized by
                ' g_Width and g_Height.
                uxBtn.OnClick = OpenNewWindow
            Else
                uxBtn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx&action=ViewContentByCategory&folder_id=0&LangType=" & m_RequestInfo.ContentLanguage & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If

        Else

            If (IsUXEnabled) Then
                ' New way of doing things.
                uxBtn.Href = g_appPath & "workarea.aspx?LangType=" & m_RequestInfo.ContentLanguage & "&amp;page=content.aspx&amp;ContentNav=" & g_folderPath & "&amp;TreeVisible=Content&amp;action=ViewContentByCategory&amp;id=" & g_folderid
                uxBtn.OnClick = OpenNewWindow
            Else
                uxBtn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?LangType=" & m_RequestInfo.ContentLanguage & "&amp;page=content.aspx&amp;ContentNav=" & g_folderPath & "&amp;TreeVisible=Content&amp;action=ViewContentByCategory&amp;id=" & g_folderid & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If

        End If

        ' Membership users never receive the workarea button, but the logout button below is added
        ' for everyone.
        If Not (IsMembershipUser()) Then
            ObjectInformation.AddButton(uxBtn)
        End If
        uxBtn = New EkWebMenuButton
        uxBtn.Enabled = True
        uxBtn.Icon = m_buttonIcons.Logout
        uxBtn.AltText = m_refMsg.GetMessage("generic logout msg")

        If (IsUXEnabled) Then
            uxBtn.Href = g_appPath & "login.aspx?action=logout"
            uxBtn.OnClick = OpenNewWindow
        Else
            uxBtn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "login.aspx?action=logout', 'Login', 250, 190, 0, 0);return false;"
        End If

        ObjectInformation.AddButton(uxBtn)
        uxBtn = New EkWebMenuButton
        uxBtn.Enabled = True

        ' The icon offers the opposite of the current state: when borders are shown, the button
        ' offers to hide them.
        If (m_RequestInfo.ShowBorders) Then
            uxBtn.Icon = m_buttonIcons.HideBorders
            uxBtn.AltText = m_refMsg.GetMessage("btn Hide Borders")
        Else
            uxBtn.Icon = m_buttonIcons.ShowBorders
            uxBtn.AltText = m_refMsg.GetMessage("btn Show Borders")
        End If

        If (IsUXEnabled) Then
            uxBtn.Href = g_appPath & "login.aspx?action=toggle"
            uxBtn.OnClick = OpenNewWindow
        Else
            uxBtn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "login.aspx?action=toggle', 'Toggle', 250, 190, 0, 0);return false;"
        End If

        ' The border toggle is built in both modes but only added when UX is disabled, so UX menus
        ' never contain it.
        If Not (IsUXEnabled) Then
            ObjectInformation.AddButton(uxBtn)
        End If
    End Sub


    Private Function EkTbGetMenuBar(ByVal OutputType As ToolbarOutputType) As String
        Dim sButtonBar As String
        Dim i As Integer

        sButtonBar = ""
        i = 0

        ExpressCounter = ExpressCounter + 1

        ' The index range comes from ObjectInformation.Buttons while each button is read from
        ' m_menuInformation. Null and disabled entries are skipped.
        For i = 0 To UBound(ObjectInformation.Buttons)
            If (Not (m_menuInformation.Button(i) Is Nothing)) Then
                If (m_menuInformation.Button(i).Enabled = True) Then
                    Select Case OutputType
                        Case ToolbarOutputType.List
                            'List Drop Down Menu
                            'Context Menu
                            If (Convert.ToInt32(MenuType.MenuType) = Convert.ToInt32(MenuType.EditorsMenu)) Then
                                'EditorsMenu for context do not want to show borders and hide borders.
                                If ((ObjectInformation.Button(i).AltText <> m_refMsg.GetMessage("btn Show Borders")) And (ObjectInformation.Button(i).AltText <> m_refMsg.GetMessage("btn Hide Borders"))) Then
                                    ' Border buttons are recognised only by their localized alt
                                    ' text, so a change to those messages must match the ones used
                                    ' in EkTbGetGenericButtons.
                                    sButtonBar = sButtonBar & EkTbCreateButtonList(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon, False)
                                End If
                            Else
                                sButtonBar = sButtonBar & EkTbCreateButtonList(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon, False)
                            End If
                        Case ToolbarOutputType.Table
                            sButtonBar = sButtonBar & EkTbCreateButton(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon)
                        Case ToolbarOutputType.JSON

                            If DisplayType.DisplayType = DisplayType.Content Then

                                ' The filter applies only to the Content display type and only
                                ' when ExcludeEditorMenuItems is present and converts to True. A
                                ' value that CType cannot turn into a Boolean throws.
                                If (System.Web.Configuration.WebConfigurationManager.AppSettings("ExcludeEditorMenuItems") IsNot Nothing) Then
                                    If CType(System.Web.Configuration.WebConfigurationManager.AppSettings("ExcludeEditorMenuItems"), Boolean) Then
                                        ' The comparison ignores case on both sides. Only edit,
                                        ' edit in context, properties and add new language fall
                                        ' through to be added; every other button hits Continue
                                        ' For.
                                        Select Case m_menuInformation.Button(i).AltText.ToLowerInvariant
                                            Case m_refMsg.GetMessage("generic Edit title").ToLowerInvariant, m_refMsg.GetMessage("generic Edit in Context title").ToLowerInvariant, m_refMsg.GetMessage("properties text").ToLowerInvariant, m_refMsg.GetMessage("generic Add new language").ToLowerInvariant
                                            Case Else
                                                Continue For
                                        End Select
                                    End If
                                End If
                            End If
                            m_UXMenu.Add(BuildMenuItem(m_menuInformation.Button(i)))
                            ' The whole m_UXMenu list is re-serialized after each addition, so the
                            ' last pass leaves the full array in sButtonBar. This method does not
                            ' clear m_UXMenu, so items added by earlier calls are included too.
                            sButtonBar = m_JsonSerializer.Serialize(m_UXMenu.ToArray())

                        Case Else
                            ' Any other output type passes False, which makes EkTbCreateButton
                            ' return bare anchors with no table markup.
                            sButtonBar = sButtonBar & EkTbCreateButton(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon, False)
                    End Select
                End If
            End If
        Next i

        If ((DisplayType.DisplayType = DisplayType.Content) Or (DisplayType.DisplayType = DisplayType.ListSummary) Or _
            (DisplayType.DisplayType = DisplayType.ListSummaryRecursive)) Then
            ' A second bar is built into m_membershipButtonBar for membership users, for asset
            ' content types and for object type 104. It is appended to, not reset, here.
            If ((m_RequestInfo.IsMembershipUser = 1) OrElse (Jallavik.Cms.Common.EkConstants.IsAssetContentType(ObjectInformation.objecttype, True) Or (ObjectInformation.objecttype = 104))) Then
                '# Membership user is special case and needs to have specific buttons added back in: add, edit, delete, properties

                For i = 0 To UBound(ObjectInformation.Buttons)
                    If Not (m_menuInformation.Button(i) Is Nothing) Then
                        ' Only the Hide Borders icon is excluded from this bar.
                        If ((m_menuInformation.Button(i).Enabled = True) AndAlso (m_menuInformation.Button(i).Icon <> m_buttonIcons.HideBorders)) Then
                            Select Case OutputType
                                Case ToolbarOutputType.List
                                    m_membershipButtonBar = m_membershipButtonBar & EkTbCreateButtonList(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon, False)
                                Case ToolbarOutputType.Table
                                    ' Unlike the first loop, the Table case here passes False, so
                                    ' these buttons are bare anchors rather than cells or rows.
                                    m_membershipButtonBar = m_membershipButtonBar & EkTbCreateButton(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon, False)
                                Case Else
                                    m_membershipButtonBar = m_membershipButtonBar & EkTbCreateButton(m_menuInformation.Button(i).EventCommand, m_menuInformation.Button(i).AltText, m_menuInformation.Button(i).Icon, False)
                            End Select
                        End If
                    End If
                Next
            End If
        End If

        EkTbGetMenuBar = sButtonBar
        ' Values 0, 2 and 1 all return the plain bar, because of the earlier assignment. Any other
        ' value wraps it in a cell holding a table; for example, value 3 with two row-style
        ' buttons gives "<td><table ...>", then two "<tr>" rows, then "</table></td>".
        Select Case m_RequestInfo.MenuDisplay
            Case 0 ' full menu
                EkTbGetMenuBar = sButtonBar
            Case 2 ' standard only
                EkTbGetMenuBar = sButtonBar
            Case 1 ' Generic only
            Case Else ' custom menu
                EkTbGetMenuBar = "<td><table border=""0"" cellspacing=""0"" cellpadding=""0"">" & sButtonBar & "</table></td>"
        End Select

    End Function

    ''' <summary>
    ''' Maps a button to a JSON menu item, copying name, click handler and decoded href, and always
    ''' marking the item enabled.
    ''' </summary>
    Private Function BuildMenuItem(ByVal button As EkWebMenuButton) As UXMenuItem
        Dim tempButton As New UXMenuItem
        tempButton.Name = button.AltText
        tempButton.OnClick = button.OnClick
        ' UX folder links are built with "&amp;" separators, and decoding turns them back into "&"
        ' for the JSON href. Links that already use a plain "&" pass through unchanged.
        tempButton.Href = HttpUtility.HtmlDecode(button.Href)
        tempButton.Enabled = True
        ' An empty list is given so the serialized item carries an empty collection instead of
        ' nothing.
        tempButton.Items = New List(Of String)
        Return tempButton
    End Function

    Private Function EkTbCreateButton(ByVal EventCommand As String, ByVal AltText As String, ByVal Icon As String, Optional ByVal bUseTable As Boolean = True) As String
        Dim sAnchor As String

        sAnchor = ""
        Dim styleCss As String = "A:link, A:visited, A:active { text-decoration: none }"

        sAnchor = "<a style=""color: black;text-decoration: none;"" href=""Javascript://"" onclick=""" & EventCommand & """><img src=""" & Icon & """ alt=""" & AltText & """ title=""" & AltText & """ border=""0""/></a>"
        ' Legacy table menus, and any caller passing False, get only the anchor and a trailing
        ' space, leaving the layout to the caller.
        If ((MenuType.MenuType = MenuType.LegacyTableMenu) Or (bUseTable = False)) Then
            EkTbCreateButton = sAnchor & " "
        ElseIf (m_RequestInfo.MenuDisplay = 0) Then
            EkTbCreateButton = "<td style=""color: black;text-decoration: none;"" onmouseover=""this.style.backgroundColor='" & OverColor & "';"" onmouseout=""this.style.backgroundColor='" & OutColor & "';"">" & sAnchor & "</td>"
        Else
            ' The anchor is rebuilt without its closing tag so that the text label added after the
            ' icon sits inside the link. Each button then becomes its own table row.
            sAnchor = "<a style=""color: black;text-decoration: none;"" href=""Javascript://"" onclick=""" & EventCommand & """><img src=""" & Icon & """ alt=""" & AltText & """ title=""" & AltText & """ border=""0""/>"
            EkTbCreateButton = "<tr><td onmouseover=""this.style.backgroundColor='" & OverColor & "';"" onmouseout=""this.style.backgroundColor='" & OutColor & "';"" style=""white-space: nowrap"">" & sAnchor & "&nbsp;&nbsp;" & AltText & "</a></td></tr>"
        End If
        Return EkTbCreateButton
    End Function

    Private Function EkTbCreateButtonList(ByVal EventCommand As String, ByVal AltText As String, ByVal Icon As String, Optional ByVal bUseTable As Boolean = True) As String
        Dim ekTbButtonList As New Text.StringBuilder()
        Dim requestUrl As String
        Dim index As Integer
        Dim isInEditView As Boolean = False
        Dim isButtonWorkarea As Boolean = False

        ' The index stays -1 when there is no valid HTTP context, so the button is treated as
        ' outside the edit view.
        index = -1

        ' Get Request url from HTTPContext
        If EkFunctions.IsContextValid Then
            requestUrl = HttpContext.Current.Request.RawUrl.ToLower()
            ' The application path is matched anywhere in the raw URL, ignoring case. For example,
            ' a raw URL of "/app/workarea.aspx" with an application path of "/app/" gives index 0,
            ' which counts as the edit view.
            index = requestUrl.IndexOf(m_RequestInfo.ApplicationPath.ToLower())
        End If

        ' Check if request url is same as that of Jallavik Application
        If (index <> -1) Then
            isInEditView = True
        End If

        ' Check if current button is workarea
        If (AltText = m_refMsg.GetMessage("workarea page title")) Then
            isButtonWorkarea = True
        End If

        ' If in edit view hide workarea button
        If (isInEditView = False) Or (isInEditView And (isButtonWorkarea = False)) Then
            ekTbButtonList.Append("<li>")
            ekTbButtonList.Append("<a href=""#"" onclick=""" & EventCommand & """>")
            ' The label is wrapped in a span after the icon, so the text is part of the clickable
            ' list entry.
            ekTbButtonList.Append("<img src=""" & Icon & """ alt=""" & AltText & """ title=""" & AltText & """ /><span>")
            ekTbButtonList.Append(AltText)
            ekTbButtonList.Append("</span></a>")
            ekTbButtonList.Append("</li>")
        End If
        Return ekTbButtonList.ToString()
    End Function

End Class
