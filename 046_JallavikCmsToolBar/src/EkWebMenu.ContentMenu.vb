' Builds the toolbar menu for one content item by creating EkWebMenuButton objects and appending
' them, in a fixed order, through ObjectInformation.AddButton. Which buttons appear depends on
' several things: whether the item's language equals the original language, whether the current
' user is a membership user, the folder type, the menuType argument and the permission table in
' m_userPermissions. Item and request data come from m_menuInformation, m_RequestInfo and
' m_objContRef. Each button is wired one of two ways: with Href plus OnClick when IsUXEnabled is
' true, or with an EventCommand that opens a popup through EkTbWebMenuPopUpWindow. Along the way
' the method sets the shared MenuBorderColor and a status text, and it ends by calling
' EkTbGetGenericButtons, so generic buttons come after the content buttons.
Imports Newtonsoft.Json
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common.EkEnumeration
Partial Public Class EkWebMenu

#Region "  functions "

#Region " Content Menu Config "
    ''' <summary>
    ''' menuType defaults to Content. Forms sets isForm, Product sets isProduct, and only a Content
    ''' menu allows the edit-in-context button. URLs are assembled mostly with "&amp;amp;"
    ''' separators, but several pieces use a bare "&amp;": the taxonomy values, the membership
    ''' document links and approveDelete.
    ''' </summary>
    Private Sub EkTbContentMenuConfig(Optional ByVal menuType As ContentMenuType = ContentMenuType.Content)
        Dim ok_editInContext As Boolean
        Dim componentPath As String
        ' Late-bound permission table read by string key, such as "CanIEdit", "ContentState" and
        ' "UserName". It is the same object as m_userPermissions, and both names are used below.
        Dim userPermissions As Object 'user permission table
        Dim MenuButton As EkWebMenuButton
        ' Status text shown inside square brackets in the title-style tooltip of properties
        ' buttons. It stays empty until one of the ContentState branches fills it, so a properties
        ' button built before those branches shows empty brackets.
        Dim sRollVer As String = ""
        Dim iconWidth As Integer
        ' Declare local vars
        Dim isForm As Boolean
        Dim isProduct As Boolean
        Dim isTransverseAssetFolder As Boolean
        Dim activeTasks As Collection
        Dim eicSelectJs As String

        ' Content Workarea
        iconWidth = g_Width
        isForm = (menuType = ContentMenuType.Forms)
        isProduct = (menuType = ContentMenuType.Product)
        ' The folder type of the item's folder is compared against FolderType value 8. A match
        ' suppresses the edit, add-language, delete, task and properties buttons, and the history
        ' button unless the membership-edit case applies. It also lets the difference button
        ' appear for asset types.
        isTransverseAssetFolder = (m_objContRef.GetFolderType(m_menuInformation.FolderId) = CType(8, EkEnumeration.FolderType))

        ' Both links are built once up front and reused by the difference and history buttons.
        ' Each carries the item id and the request's ContentLanguage, followed by
        ' g_ekClientControlParam.
        Dim diffConfig As String = g_appPath & "compare.aspx?id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_RequestInfo.ContentLanguage & g_ekClientControlParam
        Dim viewHistoryLink As String = g_appPath & "historyarea.aspx?action=report&amp;id=" & m_menuInformation.ObjectId & "&amp;showbackbutton=false&amp;LangType=" & m_RequestInfo.ContentLanguage & g_ekClientControlParam

        ' load user permissions
        userPermissions = m_userPermissions
        ' The task permissions come back as a Collection that is read later by the key
        ' "CanIAddTask". m_strError is checked immediately after this call and after IsAllowed.
        ' Any non-empty value ends the method before any button is added, so even
        ' EkTbGetGenericButtons is skipped.
        activeTasks = m_objContRef.CanIv2_0(ObjectInformation.ObjectId, "tasks")
        If Len(m_strError) > 0 Then
            Exit Sub
        End If

        ' load permissions for taxonomy
        ok_editInContext = m_objContRef.IsAllowed(m_menuInformation.FolderId, 0, "folder", "transversefolder", 0)
        ' ok_editInContext comes from IsAllowed on the item's folder with "folder" and
        ' "transversefolder". Below, it is used only as the Enabled flag of the properties
        ' buttons, so a false result shows them disabled rather than hiding them.
        If Len(m_strError) > 0 Then
            Exit Sub
        End If

        ' eicSelectJs starts empty, so edit URLs get no taxonomy suffix when neither query value
        ' is present.
        eicSelectJs = ""
        ' The taxonomy selection is carried from the current query string into every edit URL.
        ' Values are escaped with Uri.EscapeDataString, and missing or empty values add nothing.
        ' Example: SelTaxonomyId=12 and taxoverride "a b" give
        ' "&SelTaxonomyId=12&taxoverride=a%20b". These pieces use a bare & rather than &amp;.
        If EkFunctions.IsContextValid() AndAlso (Not (Current.Request.QueryString("SelTaxonomyId") Is Nothing)) AndAlso (Current.Request.QueryString("SelTaxonomyId") <> "") Then
            eicSelectJs = "&SelTaxonomyId=" + Uri.EscapeDataString(Current.Request.QueryString("SelTaxonomyId").ToString())
        End If
        ' taxoverride is appended after any SelTaxonomyId part. Each test also calls
        ' EkFunctions.IsContextValid, so without a valid context the suffix stays empty.
        If EkFunctions.IsContextValid() AndAlso (Not (Current.Request.QueryString("taxoverride") Is Nothing)) AndAlso (Current.Request.QueryString("taxoverride") <> "") Then
            eicSelectJs = eicSelectJs + "&taxoverride=" + Uri.EscapeDataString(Current.Request.QueryString("taxoverride").ToString())
        End If
        ' componentPath is the edit target used by the Edit and add-language buttons. For a
        ' non-membership user, product menus point at commerce/catalogentry.aspx with
        ' incontext=true, and everything else at editarea.aspx. Example for the original language:
        ' item 30 in folder 5 with ContentLanguage 7 gives
        ' "editarea.aspx?id=30&amp;folder_id=5&amp;type=update&amp;LangType=7" after g_appPath,
        ' followed by g_ekClientControlParam and eicSelectJs.
        If Not IsMembershipUser() Then
            If (isProduct) Then
                componentPath = g_appPath & "commerce/catalogentry.aspx?incontext=true&amp;id="
            Else
                componentPath = g_appPath & "editarea.aspx?id="
            End If

            ' The same language comparison later decides between the new-language and
            ' original-language branches, so componentPath and the button set agree on update
            ' versus addlang.
            If (m_menuInformation.ObjectLanguage = m_RequestInfo.OriginalLanguageId) Then ' original language
                componentPath = componentPath & m_menuInformation.ObjectId & "&amp;folder_id=" & m_menuInformation.FolderId & "&amp;type=update&amp;LangType=" & m_RequestInfo.ContentLanguage & g_ekClientControlParam & eicSelectJs
            Else ' new language
                ' For a new language the id parameter carries the folder id, the item id moves to
                ' content_id, and LangType is the original language. Example: item 30 in folder 5
                ' gives "editarea.aspx?id=5&amp;content_id=30&amp;type=addlang&amp;LangType=" plus
                ' the language, the client parameter and eicSelectJs.
                componentPath = componentPath & m_menuInformation.FolderId & "&amp;content_id=" & m_menuInformation.ObjectId & "&amp;type=addlang&amp;LangType=" & m_RequestInfo.OriginalLanguageId & g_ekClientControlParam & eicSelectJs
            End If
        Else
            If (m_menuInformation.ObjectLanguage = m_RequestInfo.OriginalLanguageId) Then ' original language
                ' Membership users in the original language are routed by content type. Asset
                ' types go to the community document manager with type=update and prop=doc, using
                ' bare "&" separators. Any other type goes to membership_add_content.aspx in edit
                ' mode, with the object language as lang_id.
                If (IsMembershipUser() And EkConstants.IsAssetContentType(m_menuInformation.ObjectType, True)) Then
                    componentPath = g_appPath & "community/ManageCommunityDocuments.aspx?LangType=" & m_RequestInfo.ContentLanguage & "&id=" & m_menuInformation.ObjectId & "&type=update&prop=doc" & eicSelectJs
                Else
                    componentPath = g_appPath & "membership_add_content.aspx?mode=edit&mode_id=" & m_menuInformation.ObjectId & "&amp;lang_id=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & eicSelectJs
                End If
            Else ' new language
                ' A membership user on a different language gets membership_add_content.aspx in
                ' addlang mode. The object language goes in Lang, the request's ContentLanguage in
                ' LangType and the folder id in folder.
                componentPath = g_appPath & "membership_add_content.aspx?mode=addlang&mode_id=" & m_menuInformation.ObjectId & "&amp;Lang=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&amp;LangType=" & m_RequestInfo.ContentLanguage & "&amp;folder=" & m_menuInformation.FolderId & eicSelectJs
            End If
            ' This width is set only on the membership path. It reaches only the edit popups,
            ' which take iconWidth as their second size argument.
            iconWidth = 652
        End If

        ' Enable edit
        If (m_menuInformation.ObjectLanguage <> m_RequestInfo.OriginalLanguageId) Then ' new language
            ' The add-language path needs the "Add" permission and a folder whose type is not 8. A
            ' membership user also needs AllowMembershipEdit and content that is not XMLContent.
            ' The And and Or here do not short-circuit, so every operand, including each
            ' IsMembershipUser call, is evaluated.
            If (Not (isTransverseAssetFolder)) AndAlso (m_userPermissions("Add") And ((Not IsMembershipUser()) Or (IsMembershipUser() And m_RequestInfo.AllowMembershipEdit And Not (m_menuInformation.XMLContent)))) Then

                ' For a Form display no edit or translation button is offered. A properties button
                ' is added in its place, enabled only when ok_editInContext is true.
                If (DisplayType.DisplayType = DisplayType.Form) Then
                    ' eWebEdit does not support translation
                    MenuButton = New EkWebMenuButton()
                    MenuButton.Enabled = ok_editInContext
                    MenuButton.Icon = m_buttonIcons.Properties
                    ' ObjectType 2 opens the form properties page with action=ViewForm and
                    ' form_id. Any other type opens content.aspx with action=View and id. Both
                    ' links carry the object language as LangType.
                    If (m_menuInformation.ObjectType = 2) Then
                        If (m_RequestInfo.MenuDisplay = 0) Then
                            ' With MenuDisplay 0 the tooltip is the title label, the object title
                            ' and sRollVer in brackets. sRollVer is still empty at this point, so
                            ' the brackets are empty. Any other MenuDisplay value gives the plain
                            ' properties text.
                            MenuButton.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & sRollVer & "]"
                        Else
                            MenuButton.AltText = m_refMsg.GetMessage("properties text")
                        End If
                        ' In UX mode the button is a link opened through OpenNewWindow. Otherwise
                        ' EventCommand opens a popup named 'Admin400' sized g_Width by g_Height,
                        ' and returns false so the click does nothing else.
                        If (IsUXEnabled) Then
                            MenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" & GetAutoNavString("") & "&amp;action=ViewForm&form_id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam
                            MenuButton.OnClick = OpenNewWindow
                        Else
                            MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" & GetAutoNavString("") & "&amp;action=ViewForm&form_id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    Else ' content
                        If (m_RequestInfo.MenuDisplay = 0) Then
                            MenuButton.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & sRollVer & "]"
                        Else
                            MenuButton.AltText = m_refMsg.GetMessage("properties text")
                        End If
                        If (IsUXEnabled) Then
                            MenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=View&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam
                            MenuButton.OnClick = OpenNewWindow
                        Else
                            MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=View&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    End If
                    MenuBorderColor = "GREEN"
                    ObjectInformation.AddButton(MenuButton)
                Else
                    ' Non-form displays get an edit button pointing at componentPath, which on
                    ' this branch is an addlang target for both user kinds. The button is always
                    ' added but may be disabled below.
                    MenuButton = New EkWebMenuButton()
                    MenuButton.Enabled = True
                    If (IsUXEnabled) Then
                        MenuButton.Href = componentPath
                        MenuButton.OnClick = OpenNewWindow
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & componentPath & "', 'Edit', " & g_Width & "," & iconWidth & ", 1, 1);return false;"
                    End If
                    If (m_menuInformation.ObjectLanguage = m_RequestInfo.OriginalLanguageId) Then
                        'It's original language
                        MenuButton.Icon = m_buttonIcons.Edit
                        MenuButton.AltText = m_refMsg.GetMessage("generic Edit title")
                    Else
                        'Not original language
                        MenuButton.Icon = m_buttonIcons.Add
                        MenuButton.AltText = m_refMsg.GetMessage("generic Add new language")
                        ' Poll displays and XMLContent items keep the add-language button but with
                        ' Enabled set to False, so it is still listed in the menu.
                        If (DisplayType.DisplayType = DisplayType.Poll) Then
                            MenuButton.Enabled = False
                        Else
                            'Translation not available on XML For Multiple Forms enabled content
                            If (m_menuInformation.XMLContent) Then
                                MenuButton.Enabled = False
                            End If
                        End If
                    End If
                    MenuBorderColor = "GREEN"
                    sRollVer = m_refMsg.GetMessage("status:Published")
                    ObjectInformation.AddButton(MenuButton)
                End If
            End If
        Else ' original language
            ' In the original-language branch, the edit buttons need "CanIEdit" plus the same
            ' folder and membership conditions as the add-language path. When these fail, only the
            ' status colour and text are set. The approve, preview, history, delete, task and
            ' properties buttons that follow are decided separately, whether or not editing is
            ' allowed.
            If (Not (isTransverseAssetFolder)) AndAlso (userPermissions("CanIEdit") And ((Not IsMembershipUser()) Or (IsMembershipUser() And m_RequestInfo.AllowMembershipEdit And Not (m_menuInformation.XMLContent)))) Then
                ' not a transverse content folder


                ' create edit in Context button.
                If (m_menuInformation.EnableEditInContext AndAlso ContentMenuType.Content = menuType) Then
                    ' The edit-in-context button is built only for non-asset types other than "2"
                    ' and "4", and only when both ControlId and ObjectUniqueId are non-empty. Both
                    ' values are spliced into the client script. EnableEditInContext and a Content
                    ' menu were already required just above.
                    If (Not EkConstants.IsAssetContentType(m_menuInformation.ObjectType, True)) Then
                        If (m_menuInformation.ObjectType <> "2") AndAlso (m_menuInformation.ObjectType <> "4") AndAlso (m_menuInformation.ControlId.Length > 0) AndAlso (m_menuInformation.ObjectUniqueId.Length > 0) Then
                            ' handle empty string == handle NULL OK
                            MenuButton = New EkWebMenuButton()
                            MenuButton.Enabled = True
                            Dim eicButtonClick As String = String.Empty
                            ' Only an exact "ContentDesigner" value selects that editor. Any other
                            ' InContextEditor value, including an empty one, falls through to the
                            ' Aloha callback.
                            If (m_menuInformation.InContextEditor = "ContentDesigner") Then
                                ' ObjectData is spliced in unquoted, so it must already be a
                                ' JavaScript expression. Example: ControlId "cd1", ObjectUniqueId
                                ' "u9", ObjectData "{a:1}" give
                                ' "$jallavik('#cd1').contentDesigner('u9', {a:1});return false;".
                                ' Empty ObjectData drops the second argument.
                                eicButtonClick = "$jallavik('#" & m_menuInformation.ControlId & "').contentDesigner('" & m_menuInformation.ObjectUniqueId & "'"
                                If Not String.IsNullOrEmpty(m_menuInformation.ObjectData) Then
                                    eicButtonClick &= ", " & m_menuInformation.ObjectData
                                End If
                                eicButtonClick &= ");return false;"
                            Else
                                ' The Aloha call passes ObjectUniqueId before ControlId, the
                                ' reverse of the ContentDesigner call. Example without ObjectData:
                                ' ObjectUniqueId "u9" and ControlId "cd1" give
                                ' "...Aloha.triggerCallback('edit', 'u9', 'cd1');return false;".
                                eicButtonClick = "Jallavik.Controls.Editor.Aloha.triggerCallback('edit', '" & m_menuInformation.ObjectUniqueId & "', '" & m_menuInformation.ControlId & "'"
                                If Not String.IsNullOrEmpty(m_menuInformation.ObjectData) Then
                                    ' The Aloha callback gets ObjectData merged with the current
                                    ' value of the JallavikClientManager element. Without
                                    ' ObjectData that value is not passed at all.
                                    eicButtonClick &= ", $jallavik.extend(" & m_menuInformation.ObjectData & ", { 'JallavikClientManager' : $jallavik('#JallavikClientManager').val() })"
                                End If
                                eicButtonClick &= ");return false;"
                            End If
                            ' In UX mode the link points at the "#EditInContext" anchor and the
                            ' script goes into OnClick. The trailing "return false;" keeps the
                            ' browser from following the anchor.
                            If (IsUXEnabled) Then
                                MenuButton.Href = "#EditInContext"
                                MenuButton.OnClick = eicButtonClick
                            Else
                                MenuButton.EventCommand = eicButtonClick
                            End If
                            MenuButton.Icon = m_buttonIcons.EditInContext
                            MenuButton.AltText = m_refMsg.GetMessage("generic Edit in Context title")
                            ' The content state sets the border colour and status text. Published,
                            ' CheckedIn and CheckedOut give GREEN, and the two Submitted states
                            ' give #C0C000. Every state except Published appends the user name
                            ' from the permission table. Any other state leaves both values
                            ' unchanged.
                            If (userPermissions("ContentState") = "Published") Then
                                MenuBorderColor = "GREEN"
                                sRollVer = m_refMsg.GetMessage("status:Published")
                            ElseIf (userPermissions("ContentState") = "CheckedIn") Then
                                MenuBorderColor = "GREEN"
                                sRollVer = m_refMsg.GetMessage("status:Checked In by") + " " & userPermissions("UserName")
                            ElseIf (userPermissions("ContentState") = "CheckedOut") Then
                                MenuBorderColor = "GREEN"
                                sRollVer = m_refMsg.GetMessage("status:Checked Out by") + " " & userPermissions("UserName")
                            ElseIf (userPermissions("ContentState") = "SubmittedForPublish") Then
                                MenuBorderColor = "#C0C000"
                                sRollVer = m_refMsg.GetMessage("generic Submitted by") + " " & userPermissions("UserName")
                            ElseIf (userPermissions("ContentState") = "SubmittedForDelete") Then
                                MenuBorderColor = "#C0C000"
                                sRollVer = m_refMsg.GetMessage("status:Deletion Requested by") + " " & userPermissions("UserName")
                            End If
                            ' Membership users get this button only when no XML configuration is
                            ' found. If the state is Published or the type is an asset, the
                            ' content is fetched. The button is then added if the fetch fails,
                            ' returns Nothing, has no XmlConfiguration, or has one whose Id is 0.
                            ' In other states, and for non-membership users, it is added
                            ' unconditionally.
                            If (IsMembershipUser()) Then
                                ' component will not have a config unless one has been setup. Plus
                                ' membershipusers cannot edit this one
                                If ((userPermissions("ContentState") = "Published") Or (EkConstants.IsAssetContentType(m_menuInformation.ObjectType, True))) Then
                                    Dim oContent As ContentData
                                    Dim err As Exception
                                    oContent = Nothing
                                    Try
                                        ' Any exception from GetContentById is swallowed, leaving
                                        ' oContent as Nothing, which counts as having no
                                        ' configuration and lets the button through. The id is
                                        ' taken from ObjectInformation rather than
                                        ' m_menuInformation.
                                        oContent = m_objContRef.GetContentById(ObjectInformation.ObjectId, 0)
                                    Catch err
                                    End Try
                                    If (oContent Is Nothing OrElse oContent.XmlConfiguration Is Nothing) Then
                                        ObjectInformation.AddButton(MenuButton)
                                    ElseIf (0 = oContent.XmlConfiguration.Id()) Then
                                        ObjectInformation.AddButton(MenuButton)
                                    End If
                                Else
                                    ObjectInformation.AddButton(MenuButton)
                                End If
                            Else
                                ObjectInformation.AddButton(MenuButton)
                            End If
                        End If
                    End If
                End If

                ' On a Mac with a Forms menu no Edit button is built at all. Since a Forms menu
                ' also skips the edit-in-context button, the status colour and text are not set on
                ' that path.
                If (IsMac() And isForm) Then
                    ' eWebEdit does not support forms

                Else
                    'Create "Edit" button.
                    MenuButton = New EkWebMenuButton()
                    ' The Edit button uses componentPath from the top of the method, so it opens
                    ' the update page or the membership edit or document page. Without UX it opens
                    ' a popup sized g_Width by iconWidth.
                    MenuButton.Enabled = True
                    If (IsUXEnabled) Then
                        MenuButton.Href = componentPath
                        MenuButton.OnClick = OpenNewWindow
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & componentPath & "', 'Edit', " & g_Width & "," & iconWidth & ", 1, 1);return false;"
                    End If
                    MenuButton.Icon = m_buttonIcons.Edit
                    MenuButton.AltText = m_refMsg.GetMessage("generic Edit title")
                    ' This is the same state-to-colour mapping as for the edit-in-context button.
                    ' When both buttons are built, the values are simply assigned twice with the
                    ' same result.
                    If (userPermissions("ContentState") = "Published") Then
                        MenuBorderColor = "GREEN"
                        sRollVer = m_refMsg.GetMessage("status:Published")
                    ElseIf (userPermissions("ContentState") = "CheckedIn") Then
                        MenuBorderColor = "GREEN"
                        sRollVer = m_refMsg.GetMessage("status:Checked In by") + " " & userPermissions("UserName")
                    ElseIf (userPermissions("ContentState") = "CheckedOut") Then
                        MenuBorderColor = "GREEN"
                        sRollVer = m_refMsg.GetMessage("status:Checked Out by") + " " & userPermissions("UserName")
                    ElseIf (userPermissions("ContentState") = "SubmittedForPublish") Then
                        MenuBorderColor = "#C0C000"
                        sRollVer = m_refMsg.GetMessage("generic Submitted by") + " " & userPermissions("UserName")
                    ElseIf (userPermissions("ContentState") = "SubmittedForDelete") Then
                        MenuBorderColor = "#C0C000"
                        sRollVer = m_refMsg.GetMessage("status:Deletion Requested by") + " " & userPermissions("UserName")
                    End If

                    ' The same configuration check as for the edit-in-context button decides
                    ' whether a membership user sees this Edit button.
                    If (IsMembershipUser()) Then
                        ' component will not have a config unless one has been setup. Plus 
                        ' membershipusers cannot edit this one
                        If ((userPermissions("ContentState") = "Published") Or (EkConstants.IsAssetContentType(m_menuInformation.ObjectType, True))) Then
                            Dim oContent As ContentData
                            Dim err As Exception
                            oContent = Nothing
                            Try
                                oContent = m_objContRef.GetContentById(ObjectInformation.ObjectId, 0)
                            Catch err
                            End Try

                            If (oContent Is Nothing OrElse oContent.XmlConfiguration Is Nothing) Then
                                ObjectInformation.AddButton(MenuButton)
                            ElseIf (0 = oContent.XmlConfiguration.Id()) Then
                                ' only show edit button if no config
                                ObjectInformation.AddButton(MenuButton)
                            End If
                        Else
                            ObjectInformation.AddButton(MenuButton)
                        End If
                    Else
                        ObjectInformation.AddButton(MenuButton)
                    End If

                End If

            Else
                'Not allowed to edit
                If (userPermissions("ContentState") = "Published") Then
                    MenuBorderColor = "GREEN"
                    sRollVer = m_refMsg.GetMessage("status:Published")
                ElseIf (userPermissions("ContentState") = "CheckedIn") Then
                    MenuBorderColor = "GREEN"
                    sRollVer = m_refMsg.GetMessage("status:Checked In by") + " " & userPermissions("UserName")
                ElseIf (userPermissions("ContentState") = "CheckedOut") Then
                    ' Only on this cannot-edit path does a checked-out item get a RED border
                    ' instead of GREEN.
                    sRollVer = m_refMsg.GetMessage("status:Checked Out by") + " " & userPermissions("UserName")
                    MenuBorderColor = "RED"
                ElseIf (userPermissions("ContentState") = "SubmittedForPublish") Then
                    sRollVer = m_refMsg.GetMessage("generic Submitted by") + " " & userPermissions("UserName")
                    MenuBorderColor = "#C0C000"
                ElseIf (userPermissions("ContentState") = "SubmittedForDelete") Then
                    sRollVer = m_refMsg.GetMessage("status:Deletion Requested by") + " " & userPermissions("UserName")
                    MenuBorderColor = "#C0C000"
                ElseIf (userPermissions("ContentState") = "PendingDate") Then
                    ' PendingDate is recognised only when editing is not allowed. It gives a grey
                    ' border and a status text without a user name.
                    sRollVer = m_refMsg.GetMessage("status:Pending Go Live Date")
                    MenuBorderColor = "#808080"
                End If

            End If

            'Create "Approve" button.
            If (userPermissions("CanIApprove")) Then
                ' The Approve button depends only on "CanIApprove", not on edit rights. A
                ' SubmittedForPublish state gives the normal approval view. Every other state is
                ' treated as a delete request: the requesting user goes into the tooltip and
                ' "&requestType=approveDelete" is appended to the same approval URL.
                MenuButton = New EkWebMenuButton()
                MenuButton.Enabled = True
                MenuButton.Icon = m_buttonIcons.Approval
                If (userPermissions("ContentState") = "SubmittedForPublish") Then
                    MenuButton.AltText = m_refMsg.GetMessage("generic Approve title")
                    If (IsUXEnabled) Then
                        MenuButton.Href = g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam
                        MenuButton.OnClick = OpenNewWindow
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                    End If
                Else
                    MenuButton.AltText = m_refMsg.GetMessage("Approve:Delete Request by") + " " & userPermissions("UserName")
                    If (IsUXEnabled) Then
                        MenuButton.Href = g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&requestType=approveDelete"
                        MenuButton.OnClick = OpenNewWindow
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&requestType=approveDelete" & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                    End If
                End If
                ObjectInformation.AddButton(MenuButton)
            End If

            'Create "Preview" button.
            If (userPermissions("CanIPreview")) Then
                MenuButton = New EkWebMenuButton()
                MenuButton.Enabled = True
                MenuButton.Icon = m_buttonIcons.Preview
                MenuButton.AltText = m_refMsg.GetMessage("generic Preview title")
                ' The preview address is not built on the server; GetPreviewURL runs in the
                ' browser when the button is clicked. In UX mode only OnClick is set, with no
                ' Href.
                If (QueryString <> "") Then
                    If (IsUXEnabled) Then
                        MenuButton.OnClick = "GetPreviewURL();return false;"
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow(GetPreviewURL(), 'Preview'," & g_Width & "," & g_Height & ", 1, 1);return false;"
                    End If
                Else
                    If (IsUXEnabled) Then
                        MenuButton.OnClick = "GetPreviewURL();return false;"
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow(GetPreviewURL(), 'Preview', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                    End If
                End If
                ' The preview button is created even for membership users, but it is added only
                ' for other users.
                If Not (IsMembershipUser()) Then
                    ObjectInformation.AddButton(MenuButton)
                End If

                ' create "view cont difference" button
                If (Not EkConstants.IsAssetContentType(m_menuInformation.ObjectType, True) OrElse (isTransverseAssetFolder)) Then
                    MenuButton = New EkWebMenuButton()
                    MenuButton.Enabled = True
                    MenuButton.Icon = m_buttonIcons.DocDiff
                    MenuButton.AltText = m_refMsg.GetMessage("view content difference msg")
                    If (IsUXEnabled) Then
                        MenuButton.Href = diffConfig
                        MenuButton.OnClick = OpenNewWindow
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & diffConfig & "', 'Compare',  785, 650, 1, 1);return false;"
                    End If
                    If Not IsMembershipUser() Then
                        ObjectInformation.AddButton(MenuButton)
                    End If

                End If
            End If

            ' create "view history" button
            If ((Not isTransverseAssetFolder AndAlso userPermissions("CanIHistory")) Or (userPermissions("CanIEdit") And IsMembershipUser())) Then
                ' History is shown either for a folder not of type 8 with "CanIHistory", or for a
                ' membership user with "CanIEdit" in any folder. The outer Or and the And do not
                ' short-circuit, so "CanIEdit" and IsMembershipUser are evaluated even when the
                ' first part is already true.
                MenuButton = New EkWebMenuButton()
                MenuButton.Enabled = True
                MenuButton.Icon = m_buttonIcons.History
                MenuButton.AltText = m_refMsg.GetMessage("view hist menu")
                If (IsUXEnabled) Then
                    MenuButton.Href = viewHistoryLink
                    MenuButton.OnClick = OpenNewWindow
                Else
                    MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & viewHistoryLink & "', 'History', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If

                ObjectInformation.AddButton(MenuButton)
            End If
            ' AndAlso and And share one precedence level in Visual Basic and associate left to
            ' right, so all four conditions must hold: folder not of type 8, not a product menu,
            ' "CanIDelete", and not a membership user. The button opens the content view page with
            ' calledfrom=webpage; this method performs no deletion.
            If (Not isTransverseAssetFolder AndAlso Not isProduct AndAlso userPermissions("CanIDelete") And Not IsMembershipUser()) Then
                ' create "Delete" button.
                MenuButton = New EkWebMenuButton()
                MenuButton.Enabled = True
                MenuButton.Icon = m_buttonIcons.Delete
                MenuButton.AltText = m_refMsg.GetMessage("generic Delete title")
                If (IsUXEnabled) Then
                    MenuButton.Href = g_appPath & "workarea.aspx?page=content.aspx&amp;action=View&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&amp;calledfrom=webpage"
                    MenuButton.OnClick = OpenNewWindow
                Else
                    MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx&amp;action=View&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&amp;calledfrom=webpage" & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If

                ObjectInformation.AddButton(MenuButton)
            End If

            '  Create Add Task button
            If (Not (isTransverseAssetFolder) AndAlso (userPermissions("CanIHistory") And activeTasks("CanIAddTask"))) Then
                ' Adding a task requires "CanIHistory" from the permission table together with
                ' "CanIAddTask" from the task collection. The task page is given exit.htm as its
                ' callbackpage.
                MenuButton = New EkWebMenuButton()
                MenuButton.Enabled = True
                MenuButton.Icon = m_buttonIcons.Task
                MenuButton.AltText = m_refMsg.GetMessage("btn add task")
                If (IsUXEnabled) Then
                    MenuButton.Href = g_appPath & "tasks.aspx?action=AddTask&amp;cid=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & GetAutoNavString("") & "&amp;callbackpage=exit.htm"
                    MenuButton.OnClick = OpenNewWindow
                Else
                    MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "tasks.aspx?action=AddTask&amp;cid=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & GetAutoNavString("") & "&amp;callbackpage=exit.htm', 'AddTask', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If

                ObjectInformation.AddButton(MenuButton)
            End If

            ' Create "Properties" button.
            If (Not isTransverseAssetFolder AndAlso userPermissions("SeeProperties")) Then
                ' currentFormAction picks the properties view. Forms (ObjectType 2 or a Forms
                ' menu) use "viewform", or "viewform&staged=true" when ObjectStatus is anything
                ' but "A". Other content uses "view" or "viewstaged" by the same test. Example: a
                ' content item with status "A" gets action=view.
                Dim currentFormAction As String = ""
                MenuButton = New EkWebMenuButton()
                MenuButton.Enabled = ok_editInContext
                MenuButton.Icon = m_buttonIcons.Properties
                If (m_menuInformation.ObjectType = 2 Or isForm) Then
                    If (m_menuInformation.ObjectStatus <> "A") Then
                        currentFormAction = "viewform&staged=true"
                    Else
                        currentFormAction = "viewform"
                    End If
                    If (m_RequestInfo.MenuDisplay = 0) Then
                        ' Here sRollVer holds whatever the state mapping above produced. For a
                        ' Published item, for example, the tooltip shows the title followed by the
                        ' published status text in brackets.
                        MenuButton.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & sRollVer & "]"
                    Else
                        MenuButton.AltText = m_refMsg.GetMessage("properties text")
                    End If
                    If (IsUXEnabled) Then
                        ' The form link ends with "&" and GetAutoNavString(""). Here the auto-nav
                        ' part follows the client parameter, instead of sitting right after the
                        ' page name as in the other properties links.
                        MenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx&amp;action=" & currentFormAction & "&form_id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&" & GetAutoNavString("")
                        MenuButton.OnClick = OpenNewWindow
                    Else
                        MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx&amp;action=" & currentFormAction & "&form_id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "&" & GetAutoNavString("") & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                    End If
                Else
                    If (m_menuInformation.ObjectStatus <> "A") Then
                        currentFormAction = "viewstaged"
                    Else
                        currentFormAction = "view"
                    End If
                    If (m_RequestInfo.MenuDisplay = 0) Then
                        MenuButton.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & sRollVer & "]"
                    Else
                        MenuButton.AltText = m_refMsg.GetMessage("properties text")
                    End If
                    If (isForm) Then
                        If (IsUXEnabled) Then
                            MenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" & GetAutoNavString("") & "&amp;action=" & currentFormAction & "&form_id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam
                            MenuButton.OnClick = OpenNewWindow
                        Else
                            MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" & GetAutoNavString("") & "&amp;action=" & currentFormAction & "&form_id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    Else
                        If (IsUXEnabled) Then
                            MenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=" & currentFormAction & "&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam
                            MenuButton.OnClick = OpenNewWindow
                        Else
                            MenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=" & currentFormAction & "&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & g_ekClientControlParam & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    End If
                End If
                ObjectInformation.AddButton(MenuButton)
            End If
        End If
        ' Runs on every path that did not exit early, after all content buttons, so the generic
        ' buttons follow them in the menu.
        EkTbGetGenericButtons()

    End Sub

#End Region

#End Region
End Class
