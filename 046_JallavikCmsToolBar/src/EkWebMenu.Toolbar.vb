' Builds the HTML and script markup for an editing toolbar or menu as one string, with the layout
' chosen by the menu's type. It always starts with the script and CSS dependencies. It then emits
' one of four layouts: a legacy pair of tables, a full dynamic menu with JavaScript settings,
' hidden border bars and a pop-up button panel wrapped around the content, an editors menu with a
' pin image and a hidden list, or a UX menu written as JSON. Each branch reads the same instance
' state: ToolbarCount keeps element ids and script variables unique per toolbar, buttonData
' supplies the buttons, MenuContent supplies the wrapped content, and m_RequestInfo drives the
' wrapper tag, the borders and the membership behaviour.
Option Strict Off

Imports Jallavik.Cms.Common
Imports System.Text
Imports System.Web
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.ObjectFactory

Partial Public Class EkWebMenu

#Region "Variables"

#End Region

    ''' <summary>
    ''' bShowBorders matters only in the DynamicMenuFull branch, where passing False forces the
    ''' borderless variant even when the request asks for borders.
    ''' </summary>
    Private Function EkTbGetToolbar(Optional ByVal bShowBorders As Boolean = True) As String
        Dim Result As String = ""
        Dim tsb As StringBuilder = Nothing
        Dim anchorAttributeString As String = ""

        ' The Catch is empty, so any exception ends the branch early, and Finally still returns
        ' whatever markup was appended up to that point rather than raising an error.
        Try
            tsb = New StringBuilder

            ' Javascript and CSS dependencies
            tsb.Append(EkTbGetWebMenuScript())

            ' Enum values are compared as integers. If the selected type matches no case, the
            ' result holds only the dependency script from the line above.
            Select Case Convert.ToInt32(MenuType.MenuType)
                Case Convert.ToInt32(MenuType.LegacyTableMenu)
                    'this is deprecated because the toolbar that was needed with Membership needs to be looked at.
                    ' currently this is the toolbar type for the folder interface tabs.  Which needs to change.
                    tsb.Append(EkTbGetLegacyToolbar() & "<td id=""EkTbOuterElmt_" & Me.ToolbarCount & """ style=""background-color: " & Me.MenuBackgroundColor & ";"">" & Me.buttonData & "</td></tr></table>" & EkTbGetLegacyToolbar() & "<td>" & Me.MenuContent.ToString() & "</td></tr></table>")
                Case Convert.ToInt32(MenuType.DynamicMenuFull)
                    ' The script block declares page-level variables suffixed with ToolbarCount,
                    ' so several toolbars can coexist; for example, a count of 2 gives
                    ' m_EkTbTimeout_2. LCase turns a Boolean such as True into the JavaScript
                    ' literal true.
                    tsb.Append("<script type=""text/javascript""><!--" & Environment.NewLine)
                    tsb.Append("var m_EkTbTimeout_" & Me.ToolbarCount & " = null;" & Environment.NewLine)
                    tsb.Append("var m_EkTbAutomaticOutsideBorder_" & Me.ToolbarCount & " = " & LCase(Me.AutoAdjustOutsideBorder) & ";" & Environment.NewLine)
                    tsb.Append("var m_EkTbOutsideBorder_" & Me.ToolbarCount & " = " & LCase(Me.OutSideBorders) & ";" & Environment.NewLine)
                    tsb.Append("var m_EkTbMenuOffDelay_" & Me.ToolbarCount & " = " & Me.MenuOffDelay & ";" & Environment.NewLine)
                    tsb.Append("var m_EkTbMenuBorderWidth_" & Me.ToolbarCount & " = " & Me.MenuBorderWidth & ";" & Environment.NewLine)

                    tsb.Append("//-->" & Environment.NewLine)
                    tsb.Append("</script>" & Environment.NewLine)

                    ' A ToolBarFormatTag of "div" gives a div wrapper; any other value gives a
                    ' full-width single-cell table. The opening tag is left unclosed so the id
                    ' attribute appended next completes it, and the closing tag written after the
                    ' branch must match this choice.
                    If (m_RequestInfo.ToolBarFormatTag = "div") Then
                        tsb.Append("<div ")
                    Else
                        tsb.Append("<table width=""100%"" cellspacing=""0"" cellpadding=""0"" ><tr><td ")
                    End If

                    ' The bordered variant requires three things together: borders enabled for the
                    ' request, a user who is not a membership user (IsMembershipUser = 0), and a
                    ' caller that did not pass False.
                    If (True = m_RequestInfo.ShowBorders AndAlso m_RequestInfo.IsMembershipUser = 0 AndAlso True = bShowBorders) Then
                        tsb.Append(" id=""EkTbOuterElmt_" & Me.ToolbarCount & """ >" & Environment.NewLine)
                        ' Each of the four edge bars is 3px thick in MenuBorderColor, starts
                        ' hidden with zero length, and routes click, context menu and mouse-out
                        ' events to the EkTb script functions.
                        tsb.Append("<div id=""EkTbLeftBar_" & Me.ToolbarCount & """ onclick=""EkTbMacShowToolbar(event, this);"" oncontextmenu=""return EkTbShowToolbar(event, this);"" onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LINE-HEIGHT: 0px; BACKGROUND-COLOR: " & Me.MenuBorderColor & "; position: absolute; top: 0px; left: 0px; width: 3px; height: 0px;""></div>" & Environment.NewLine)
                        tsb.Append("<div id=""EkTbRightBar_" & Me.ToolbarCount & """ onclick=""EkTbMacShowToolbar(event, this);"" oncontextmenu=""return EkTbShowToolbar(event, this);"" onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LINE-HEIGHT: 0px; BACKGROUND-COLOR: " & Me.MenuBorderColor & "; position: absolute; top: 0px; left: 0px; width: 3px; height: 0px;""></div>" & Environment.NewLine)
                        tsb.Append("<div id=""EkTbBottomBar_" & Me.ToolbarCount & """ onclick=""EkTbMacShowToolbar(event, this);"" oncontextmenu=""return EkTbShowToolbar(event, this);"" onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LEFT: 0px; WIDTH: 0px; LINE-HEIGHT: 0px; POSITION: absolute; TOP: 0px; HEIGHT: 3px; BACKGROUND-COLOR: " & Me.MenuBorderColor & """></div>" & Environment.NewLine)
                        tsb.Append("<div id=""EkTbTopBar_" & Me.ToolbarCount & """ onclick=""EkTbMacShowToolbar(event, this);"" oncontextmenu=""return EkTbShowToolbar(event, this);"" onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LINE-HEIGHT: 0px; BACKGROUND-COLOR: " & Me.MenuBorderColor & "; position: absolute; top: 0px; left: 0px; width: 0px; height: 3px;""></div>" & Environment.NewLine)
                        ' The pop-up panel starts hidden at 10px,10px above other content (z-index
                        ' 32000). It puts buttonData in one table row, framed by a white 2px table
                        ' and an inner border of ToolbarBorderWidth pixels. Its context menu
                        ' handler stops bubbling and returns false.
                        tsb.Append("<div id=""EkTbToolbar_" & Me.ToolbarCount & """ onmouseover=""EkTbCancelOff(this);"" onmouseout=""EkTbRollOut(event, this);"" style=""Z-INDEX: 32000; DISPLAY: none; LEFT: 10px; POSITION: absolute; TOP: 10px;BACKGROUND-COLOR: White"" oncontextmenu=""EkTbStopBubble(event, this);return false;"">" & Environment.NewLine)
                        tsb.Append("<table cellspacing=""0"" cellpadding=""0"" style=""BORDER-TOP: white 2px solid; BORDER-BOTTOM: white 2px solid; BORDER-LEFT: white 2px solid; BORDER-RIGHT: white 2px solid;width: 5px""><tr><td>" & Environment.NewLine)
                        tsb.Append("<table cellpadding=""1"" cellspacing=""1"" style=""white-space: nowrap;BORDER-TOP: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BORDER-RIGHT: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BORDER-LEFT: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BORDER-BOTTOM: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BACKGROUND-COLOR: " & Me.MenuBackgroundColor & ";""><tr>" & Me.buttonData & "</tr></table>" & Environment.NewLine)
                        tsb.Append("</td></tr></table>" & Environment.NewLine)
                        tsb.Append("</div>" & Environment.NewLine)
                        ' The base div wraps the real page content and carries the rollover
                        ' handlers. The membership button bar is placed above the content only
                        ' when it is non-empty.
                        tsb.Append("<div id=""EkTbBase_" & Me.ToolbarCount & """ onmouseenter=""EkTbRollOver(event, this);"" onclick=""EkTbMacShowToolbar(event, this);"" oncontextmenu=""return EkTbShowToolbar(event, this);"" onmouseover=""EkTbRollOver(event, this);"" onmouseout=""EkTbRollOut(event, this);"" style=""BACKGROUND-COLOR: transparent; WIDTH: 100%;"">" & Environment.NewLine)
                        If (m_membershipButtonBar <> "") Then
                            tsb.Append("<div id=""EkTbTopToolbar_" & Me.ToolbarCount & """>" & m_membershipButtonBar & "</div>" & Environment.NewLine)
                        End If
                        tsb.Append(Me.MenuContent.ToString() & Environment.NewLine)
                        tsb.Append("</div>" & Environment.NewLine)
                    Else
                        ' In the borderless variant, the click and context menu handlers are
                        ' attached only for non-membership users. For a membership user, IIf
                        ' yields an empty string, so the bars and the base div keep only their
                        ' mouse handlers.
                        anchorAttributeString = IIf(m_RequestInfo.IsMembershipUser = 0, " onclick=""EkTbMacShowToolbar(event, this);"" oncontextmenu=""return EkTbShowToolbar(event, this);""", "")
                        tsb.Append(" id=""EkTbOuterElmt_" & Me.ToolbarCount & """ >" & Environment.NewLine)
                        ' The bars have the same ids as in the bordered variant but zero width,
                        ' zero height and no background colour.
                        tsb.Append("<div id=""EkTbLeftBar_" & Me.ToolbarCount & """" & anchorAttributeString & " onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LINE-HEIGHT: 0px; position: absolute; top: 0px; left: 0px; width: 0px; height: 0px;""></div>" & Environment.NewLine)
                        tsb.Append("<div id=""EkTbRightBar_" & Me.ToolbarCount & """" & anchorAttributeString & " onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LINE-HEIGHT: 0px; position: absolute; top: 0px; left: 0px; width: 0px; height: 0px;""></div>" & Environment.NewLine)
                        tsb.Append("<div id=""EkTbBottomBar_" & Me.ToolbarCount & """" & anchorAttributeString & " onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LEFT: 0px; WIDTH: 0px; LINE-HEIGHT: 0px; POSITION: absolute; TOP: 0px; HEIGHT: 0px;""></div>" & Environment.NewLine)
                        tsb.Append("<div id=""EkTbTopBar_" & Me.ToolbarCount & """" & anchorAttributeString & " onmouseout=""EkTbRollOut(event, this);"" style=""BORDER-TOP: 0px; BORDER-LEFT: 0px; BORDER-RIGHT: 0px; BORDER-BOTTOM: 0px; Z-INDEX: 32000; DISPLAY: none; FONT-SIZE: 0px; LINE-HEIGHT: 0px; position: absolute; top: 0px; left: 0px; width: 0px; height: 0px;""></div>" & Environment.NewLine)
                        ' The pop-up panel below is identical to the bordered variant.
                        tsb.Append("<div id=""EkTbToolbar_" & Me.ToolbarCount & """ onmouseover=""EkTbCancelOff(this);"" onmouseout=""EkTbRollOut(event, this);"" style=""Z-INDEX: 32000; DISPLAY: none; LEFT: 10px; POSITION: absolute; TOP: 10px;BACKGROUND-COLOR: White"" oncontextmenu=""EkTbStopBubble(event, this);return false;"">" & Environment.NewLine)
                        tsb.Append("<table cellspacing=""0"" cellpadding=""0"" style=""BORDER-TOP: white 2px solid; BORDER-BOTTOM: white 2px solid; BORDER-LEFT: white 2px solid; BORDER-RIGHT: white 2px solid;width: 5px""><tr><td>" & Environment.NewLine)
                        tsb.Append("<table cellpadding=""1"" cellspacing=""1"" style=""white-space: nowrap;BORDER-TOP: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BORDER-RIGHT: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BORDER-LEFT: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BORDER-BOTTOM: " & Me.MenuBorderColor & " " & Me.ToolbarBorderWidth & "px solid;BACKGROUND-COLOR: " & Me.MenuBackgroundColor & ";""><tr>" & Me.buttonData & "</tr></table>" & Environment.NewLine)
                        tsb.Append("</td></tr></table>" & Environment.NewLine)
                        tsb.Append("</div>" & Environment.NewLine)
                        ' The base div here gets anchorAttributeString in place of the fixed click
                        ' and context menu handlers.
                        tsb.Append("<div id=""EkTbBase_" & Me.ToolbarCount & """ onmouseenter=""EkTbRollOver(event, this);""" & anchorAttributeString & " onmouseover=""EkTbRollOver(event, this);"" onmouseout=""EkTbRollOut(event, this);"" style=""BACKGROUND-COLOR: transparent; WIDTH: 100%;"">" & Environment.NewLine)
                        If (m_membershipButtonBar <> "") Then
                            tsb.Append("<div id=""EkTbTopToolbar_" & Me.ToolbarCount & """>" & m_membershipButtonBar & "</div>" & Environment.NewLine)
                        End If
                        tsb.Append(Me.MenuContent.ToString() & Environment.NewLine)
                        tsb.Append("</div>" & Environment.NewLine)
                    End If

                    ' This closes the wrapper opened at the start of the branch, a div or the
                    ' table, row and cell.
                    If (m_RequestInfo.ToolBarFormatTag = "div") Then
                        tsb.Append("</div>" & Environment.NewLine)
                    Else
                        tsb.Append("</td></tr></table>" & Environment.NewLine)
                    End If

                Case Convert.ToInt32(MenuType.EditorsMenu)
                    ' A fresh GUID on each call ties the anchor's data attribute to the list's id,
                    ' so two editors menus on one page never share an id.
                    Dim anId As String = Guid.NewGuid().ToString()
                    tsb.Append("<!-- to view event binding for jallavik editor's menu see webtoolbar.js -->" & Environment.NewLine)
                    tsb.Append("<a href=""#ViewEditorsMenu"" data-jallavik-editorsmenu-id=""JallavikEditorsMenu" + anId + """ onclick=""return false;"" class=""JallavikEditorsMenuMarker"">")
                    ' The image path is prefixed with g_appPath, and the alt and title text come
                    ' from the localized message "lbl editors menu".
                    tsb.Append("<img src=""" & g_appPath & "images/application/pin_grey.gif"" alt=""" & m_refMsg.GetMessage("lbl editors menu") & """ title=""" & m_refMsg.GetMessage("lbl editors menu") & """ /></a>" & Environment.NewLine)
                    tsb.Append("<ul id=""JallavikEditorsMenu" + anId + """ class=""JallavikEditorsMenu"" style=""display:none;"">" & Environment.NewLine)
                    ' buttonData is placed directly inside the hidden ul, and MenuContent follows
                    ' after the list closes.
                    tsb.Append(Me.buttonData)
                    tsb.Append(Environment.NewLine & "</ul>" & Environment.NewLine)
                    tsb.Append(Me.MenuContent.ToString())
                ' In both sub-branches, buttonData is inserted unquoted as the value of Items, so
                ' it has to be JSON in its own right for the result to parse.
                Case Convert.ToInt32(MenuType.UXMenu)
                    'check if we just want json or the isMenu html
                    If m_menuInformation.DataOnly Then
                        'build JSON for the menu and items
                        tsb.Append("{""Name"":""" + GetControlName() + """, ""Href"":null, ""OnClick"":null, ""Enabled"":true, ""Items"":" & Me.buttonData & "}")
                    Else
                        ' The JSON sits in a single-quoted attribute, so its double quotes need no
                        ' escaping; the menu content is rendered inside the same div after it.
                        tsb.Append("<div data-jallavik-editors-menu='{""Name"":""" + GetControlName() + """, ""Href"":null, ""OnClick"":null, ""Enabled"":true, ""Items"":" & Me.buttonData & "}'>" & Environment.NewLine)
                        tsb.Append(Me.MenuContent.ToString())
                        tsb.Append(Environment.NewLine & "</div>" & Environment.NewLine)
                    End If

            End Select
        Catch ex As Exception
        Finally
            ' This runs on success and after a swallowed exception alike, so the returned string
            ' is always the builder's contents at that moment.
            Result = tsb.ToString()
            tsb = Nothing
        End Try
        Return Result
    End Function

End Class
