Imports System.Data.SqlTypes.SqlChars
Imports System.web.httpcontext
Imports System.Web.UI.Page
Imports System.Configuration
Imports Jallavik.Cms
Imports Jallavik.Cms.common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Commerce.inventory
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Framework.UI
Partial Public Class EkWebMenu
#Region "Private Properties"
#End Region

#Region "Community Toolbars"
    ''' <summary>
    ''' Builds at most one edit button for the profile whose id is in m_menuInformation.ObjectId,
    ''' then always appends the generic buttons. When the profile belongs to the requesting user the
    ''' link uses groupid 888888 and grouptype 1. Otherwise only an administrator gets a button,
    ''' with groupid 2 and grouptype 0. Example: ObjectId 42 viewed by user 42 yields "Edit my
    ''' profile", while user 7 who is not an admin gets no button.
    ''' </summary>
    Private Sub EkTbCommunityProfileConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        Dim action As String
        Dim altText As String
        action = ""
        altText = ""
        Dim showButton As Boolean = False

        ' An id of zero or less means there is no profile to act on, so the method goes straight
        ' to the generic buttons.
        If m_menuInformation.ObjectId > 0 Then
            ' The self check comes first, so an administrator viewing their own profile gets the
            ' self link, not the admin one.
            If (m_menuInformation.ObjectId = m_RequestInfo.UserId) Then
                altText = "Edit my profile"
                showButton = True
                action = "workarea.aspx?page=users.aspx&action=View&LangType=" & m_menuInformation.ObjectLanguage.ToString() & "&groupid=888888&grouptype=1&id=" & m_menuInformation.ObjectId.ToString() & "&FromUsers=&OrderBy=user_name"
            ElseIf (Me.IsAdmin()) Then
                altText = "Edit this profile"
                showButton = True
                action = "workarea.aspx?page=users.aspx&action=View&LangType=" & m_menuInformation.ObjectLanguage.ToString() & "&groupid=2&grouptype=0&id=" & m_menuInformation.ObjectId.ToString() & "&FromUsers=&OrderBy=user_name"
            End If
            ' showButton stays False when neither branch matched, and the empty action is then
            ' never used.
            If (showButton) Then
                objEkWebMenuButton = New EkWebMenuButton
                objEkWebMenuButton.Icon = m_buttonIcons.Edit
                ' With UX enabled the button is a plain link opened through OpenNewWindow.
                ' Otherwise the same URL is wrapped in a script call that opens a popup sized by
                ' g_Width and g_Height and returns false to cancel the default click.
                If (Me.IsUXEnabled) Then
                    objEkWebMenuButton.Href = g_appPath & action
                    objEkWebMenuButton.OnClick = Me.OpenNewWindow
                Else
                    objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & action & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If
                objEkWebMenuButton.AltText = altText
                ' Buttons are added in the order they are created, so this edit button comes
                ' before the generic ones appended below.
                Me.m_menuInformation.AddButton(objEkWebMenuButton)
            End If
        End If
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
    ''' <summary>
    ''' Uses the same decision and the same URLs as the profile toolbar and differs only in the alt
    ''' texts. Both the self branch and the admin branch point at the users page View action for
    ''' ObjectId.
    ''' </summary>
    Private Sub EkTbCommunityMessagingConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        Dim action As String
        Dim altText As String
        action = ""
        altText = ""
        Dim showButton As Boolean = False

        If m_menuInformation.ObjectId > 0 Then
            If (m_menuInformation.ObjectId = m_RequestInfo.UserId) Then
                altText = "View my messages"
                showButton = True
                action = "workarea.aspx?page=users.aspx&action=View&LangType=" & m_menuInformation.ObjectLanguage.ToString() & "&groupid=888888&grouptype=1&id=" & m_menuInformation.ObjectId.ToString() & "&FromUsers=&OrderBy=user_name"
            ElseIf (Me.IsAdmin()) Then
                altText = "View users messages"
                showButton = True
                action = "workarea.aspx?page=users.aspx&action=View&LangType=" & m_menuInformation.ObjectLanguage.ToString() & "&groupid=2&grouptype=0&id=" & m_menuInformation.ObjectId.ToString() & "&FromUsers=&OrderBy=user_name"
            End If
            If (showButton) Then
                objEkWebMenuButton = New EkWebMenuButton
                objEkWebMenuButton.Icon = m_buttonIcons.Edit
                If (Me.IsUXEnabled) Then
                    objEkWebMenuButton.Href = g_appPath & action
                    objEkWebMenuButton.OnClick = Me.OpenNewWindow
                Else
                    objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & action & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If
                objEkWebMenuButton.AltText = altText
                Me.m_menuInformation.AddButton(objEkWebMenuButton)
            End If
        End If
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
    ''' <summary>
    ''' These community toolbars add nothing of their own and contribute only the generic buttons.
    ''' </summary>
    Private Sub EkTbCommunityInviteConfig()
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
    Private Sub EkTbCommunityUserSearch()
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
    Private Sub EkTbCommunitySocialBar()
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region

#Region "Analytics Toolbars"
    ''' <summary>
    ''' Adds a report button only when a content id is present. The statistics page receives the id
    ''' and language, and the alt text comes from the resource message lookup.
    ''' </summary>
    Private Sub EkTbContentFlaggingConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        If (m_menuInformation.ObjectId > 0) Then

            objEkWebMenuButton = New EkWebMenuButton
            objEkWebMenuButton.Icon = m_buttonIcons.ContentRating
            If (Me.IsUXEnabled) Then
                ' Both branches build the same statistics URL; only the wrapper around it differs.
                objEkWebMenuButton.Href = g_appPath & "workarea.aspx?page=ContentStatistics.aspx&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage
                objEkWebMenuButton.OnClick = Me.OpenNewWindow
            Else
                objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=ContentStatistics.aspx&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn View Advanced Report")
            Me.m_menuInformation.AddButton(objEkWebMenuButton)
        End If
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region

#Region "Poll Toolbars"
    ''' <summary>
    ''' Asks the content API for the user's permissions on the current content and adds a New Poll
    ''' button when editing is allowed. It finishes with the Forms content menu rather than the
    ''' generic buttons. The EkContent instance is created only when needed and kept in m_objContRef
    ''' for later calls.
    ''' </summary>
    Private Sub EkTbPollConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        Dim _actionCollection As Collection
        Dim taxparam As String = ""

        If (IsNothing(m_objContRef)) Then
            m_objContRef = New Jallavik.Cms.Content.EkContent(m_RequestInfo)
        End If
        ' CanIv2_0 returns a Collection keyed by permission name, and CanIEdit is read from it
        ' below.
        _actionCollection = m_objContRef.CanIv2_0(m_menuInformation.ObjectId, "content")
        ' A non-empty m_strError after the permission call ends the method with no buttons at all,
        ' not even the content menu.
        If (Len(m_strError) > 0) Then
            Return
        End If
        ' IsContextValid is tested first so HttpContext.Current is read only inside a request, and
        ' AndAlso short-circuits before the value is compared. Example: SelTaxonomyId=12 gives
        ' taxparam "&amp;SelTaxonomyId=12".
        If (EkFunctions.IsContextValid() AndAlso Not (System.Web.HttpContext.Current.Request.QueryString("SelTaxonomyId") Is Nothing) AndAlso Not (System.Web.HttpContext.Current.Request.QueryString("SelTaxonomyId") = "")) Then
            taxparam = "&amp;SelTaxonomyId=" & System.Uri.EscapeDataString(System.Web.HttpContext.Current.Request.QueryString("SelTaxonomyId").ToString)
        End If
        ' taxoverride is appended to whatever taxparam already holds. With both values present and
        ' taxoverride=1, the result reads "&amp;SelTaxonomyId=12&taxoverride=1". Each value is
        ' escaped before it is joined.
        If (EkFunctions.IsContextValid() AndAlso Not (System.Web.HttpContext.Current.Request.QueryString("taxoverride") Is Nothing) AndAlso Not (System.Web.HttpContext.Current.Request.QueryString("taxoverride") = "")) Then
            taxparam = taxparam & "&taxoverride=" & System.Uri.EscapeDataString(System.Web.HttpContext.Current.Request.QueryString("taxoverride").ToString())
        End If
        Try
            ' CBool on the collection item throws if the key is missing or cannot be converted.
            ' The Catch below absorbs that, so the content menu is still built.
            If (CBool(_actionCollection("CanIEdit"))) Then
                objEkWebMenuButton = New EkWebMenuButton
                objEkWebMenuButton.Icon = m_buttonIcons.NewPoll
                If (Me.IsUXEnabled) Then
                    ' The edit page opens in new poll mode for this id with poll=renew, and any
                    ' taxonomy parameters are carried through.
                    objEkWebMenuButton.Href = g_appPath & "workarea.aspx?page=edit.aspx&new=true&form_type=poll&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;type=update" & "&poll=renew" & taxparam
                    objEkWebMenuButton.OnClick = Me.OpenNewWindow
                Else
                    objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=edit.aspx&new=true&form_type=poll&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;type=update" & "&poll=renew" & taxparam & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If
                objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn New Poll")
                Me.m_menuInformation.AddButton(objEkWebMenuButton)
            End If
        Catch ex As Exception
            'don't show the add button'
        End Try

        'Get content menu commands
        Me.EkTbContentMenuConfig(EkWebMenu.ContentMenuType.Forms)
    End Sub
#End Region

#Region "Taxonomy Toolbars"
    ''' <summary>
    ''' The taxonomy and content list toolbars carry only the generic buttons.
    ''' </summary>
    Private Sub EkTbTaxonomyConfig()
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region

#Region "ContentList Toolbars"
    Private Sub EkTbContentListConfig()
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region

#Region "Analytics Toolbars"
    Private Sub EkTbAnalyticsConfig()
    End Sub
    ''' <summary>
    ''' Always adds two analytics buttons, one for this content's activity and one for site-wide
    ''' analytics, then the generic buttons. Unlike most toolbars here, it does not test for a
    ''' positive ObjectId.
    ''' </summary>
    Private Sub EkTbAnalyticsTrackerConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        objEkWebMenuButton = New EkWebMenuButton
        objEkWebMenuButton.Icon = m_buttonIcons.Analytics
        If (Me.IsUXEnabled) Then

            ' The title travels as the url parameter. Appending an empty string turns a Nothing
            ' title into an empty string before escaping. Any apostrophe left after
            ' EscapeDataString becomes %27, so it cannot end the single-quoted argument in the
            ' popup script.
            objEkWebMenuButton.Href = g_appPath & "workarea.aspx?page=ContentAnalytics.aspx&amp;type=content&amp;id=" & m_menuInformation.ObjectId & "&url=" & System.Uri.EscapeDataString(m_menuInformation.ObjectTitle & "").Replace("'", "%27") & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&report=2&landing=1"
            objEkWebMenuButton.OnClick = Me.OpenNewWindow
        Else
            objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=ContentAnalytics.aspx&amp;type=content&amp;id=" & m_menuInformation.ObjectId & "&url=" & System.Uri.EscapeDataString(m_menuInformation.ObjectTitle & "").Replace("'", "%27") & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&report=2&landing=1', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
        End If

        objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn View Pre8 Page Activity")
        Me.m_menuInformation.AddButton(objEkWebMenuButton)

        objEkWebMenuButton = New EkWebMenuButton
        objEkWebMenuButton.Icon = m_buttonIcons.ContentRating
        If (Me.IsUXEnabled) Then
            ' The site analytics link carries only the language and landing=2, not the content id.
            objEkWebMenuButton.Href = g_appPath & "workarea.aspx?page=ContentAnalytics.aspx&amp;LangType=" & m_menuInformation.ObjectLanguage & "&landing=2"
            objEkWebMenuButton.OnClick = Me.OpenNewWindow
        Else
            objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=ContentAnalytics.aspx&amp;LangType=" & m_menuInformation.ObjectLanguage & "&landing=2', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
        End If
        objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn View Pre8 Site Analytics")
        Me.m_menuInformation.AddButton(objEkWebMenuButton)
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region

#Region "Image Editor Toolbar"
    ''' <summary>
    ''' Chooses one image button from ObjectStatus. A value of "1" gives a button labelled by the
    ''' Hide Edit Image message that calls EkDoneEditImage. A value of "2" gives an add-image
    ''' button, and any other value gives an edit-image button; both call EkEditImage with
    ''' ObjectPath. The path sits inside single quotes in the script, so the client function
    ''' receives it as a string.
    ''' </summary>
    Private Sub EkTbImageConfig()
        Dim objEkWebMenuButton As EkWebMenuButton

        If m_menuInformation.ObjectStatus = "1" Then
            objEkWebMenuButton = New EkWebMenuButton
            objEkWebMenuButton.Icon = m_buttonIcons.HideBorders
            If (Me.IsUXEnabled) Then
                objEkWebMenuButton.OnClick = "EkDoneEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            Else
                objEkWebMenuButton.EventCommand = "javascript:EkDoneEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            End If
            objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn Hide Edit Image")
            Me.m_menuInformation.AddButton(objEkWebMenuButton)
        ElseIf m_menuInformation.ObjectStatus = "2" Then
            objEkWebMenuButton = New EkWebMenuButton
            objEkWebMenuButton.Icon = m_buttonIcons.Edit
            If (Me.IsUXEnabled) Then
                objEkWebMenuButton.OnClick = "EkEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            Else
                objEkWebMenuButton.EventCommand = "javascript:EkEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            End If
            objEkWebMenuButton.EventCommand = "javascript:EkEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn add image")
            Me.m_menuInformation.AddButton(objEkWebMenuButton)
        Else
            objEkWebMenuButton = New EkWebMenuButton
            objEkWebMenuButton.Icon = m_buttonIcons.Edit
            If (Me.IsUXEnabled) Then
                objEkWebMenuButton.OnClick = "EkEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            Else
                objEkWebMenuButton.EventCommand = "javascript:EkEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            End If
            objEkWebMenuButton.EventCommand = "javascript:EkEditImage('" & m_menuInformation.ObjectPath & "');return false;"
            objEkWebMenuButton.AltText = m_refMsg.GetMessage("btn Edit Image")
            Me.m_menuInformation.AddButton(objEkWebMenuButton)
        End If
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region

#Region "Folder Toolbar"
    ''' <summary>
    ''' Builds the blog toolbar in three steps. It adds new post buttons when the user may add
    ''' content here and a properties button when a non-member views a visible folder, then the
    ''' generic buttons.
    ''' </summary>
    Private Sub EkTbBlogEntriesConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        Dim showButton As Boolean
        Dim xmlArray() As Jallavik.Cms.XmlConfigData
        Dim x As Integer

        'add the "new post button"
        If (m_menuInformation.ObjectPath <> "notification" AndAlso CBool(m_userPermissions("Add")) AndAlso m_userPermissions("InMembership") = False) Then
            ' New post buttons appear only when ObjectPath is not "notification", the Add
            ' permission is true and the user is not flagged InMembership.
            showButton = True
        Else
            showButton = False
        End If

        If (showButton = True) Then
            xmlArray = Nothing
            ' The folder's enabled XML configurations decide which post types are offered. A
            ' Nothing result skips every new post button, although the properties button can still
            ' follow.
            xmlArray = m_objContRef.GetEnabledXmlConfigsByFolder(m_menuInformation.FolderId)

            If (Not (xmlArray Is Nothing)) Then
                ' When the configurations permit non-formatted content, a plain post button with
                ' xid=0 is added first, ahead of the per-configuration buttons.
                If (Jallavik.Cms.Common.EkConstants.IsNonFormattedContentAllowed(xmlArray) = True) Then
                    objEkWebMenuButton = New EkWebMenuButton
                    objEkWebMenuButton.AltText = m_refMsg.GetMessage("lbl new post")
                    objEkWebMenuButton.Icon = Me.m_buttonIcons.BlogPost
                    If (Me.IsUXEnabled) Then
                        objEkWebMenuButton.Href = g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;xid=0&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;type=add&amp;pullapproval=&amp;folder_id=" & m_menuInformation.FolderId & "&amp;ContentNav=" & GetCurrentFolderPath() & "&amp;TreeVisible=Content"
                        objEkWebMenuButton.OnClick = Me.OpenNewWindow
                    Else
                        objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & Me.g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;xid=0&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;type=add&amp;pullapproval=&amp;folder_id=" & m_menuInformation.FolderId & "&amp;ContentNav=" & GetCurrentFolderPath() & "&amp;TreeVisible=Content', 'Add'," & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                    End If
                    Me.m_menuInformation.AddButton(objEkWebMenuButton)
                End If

                'now use the array to make a new post button for each content block configuration.
                For x = 0 To xmlArray.Length - 1
                    ' Adds one button per configuration, labelled with the New message plus its
                    ' Title, and passes its Id as xid. Entries with Id 0 are skipped, so an array
                    ' holding ids 0, 5 and 9 yields two buttons.
                    If (xmlArray(x).Id <> 0) Then
                        objEkWebMenuButton = New EkWebMenuButton
                        objEkWebMenuButton.AltText = m_refMsg.GetMessage("lbl New") & " " & xmlArray(x).Title
                        objEkWebMenuButton.Icon = Me.m_buttonIcons.BlogPost
                        If (Me.IsUXEnabled) Then
                            objEkWebMenuButton.Href = g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;xid=" & xmlArray(x).Id.ToString & "&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;type=add&amp;pullapproval=&" & GetAutoNavString("")
                            objEkWebMenuButton.OnClick = Me.OpenNewWindow
                        Else
                            objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & Me.g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;xid=" & xmlArray(x).Id.ToString & "&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;type=add&amp;pullapproval=&" & GetAutoNavString("") & "', 'Add'," & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                        End If
                        Me.m_menuInformation.AddButton(objEkWebMenuButton)
                    End If
                Next x
            End If
        End If

        'add the properties button
        If (CBool(m_userPermissions("InMembership") = False AndAlso m_objContRef.IsFolderHidden(m_menuInformation.FolderId) = False)) Then
            ' Membership users and hidden folders get no properties button. The link opens the
            ' properties tab of the folder named by FolderId.
            objEkWebMenuButton = New EkWebMenuButton
            objEkWebMenuButton.AltText = m_refMsg.GetMessage("properties text")
            objEkWebMenuButton.Icon = m_buttonIcons.Properties
            If (Me.IsUXEnabled) Then
                objEkWebMenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId.ToString
                objEkWebMenuButton.OnClick = Me.OpenNewWindow
            Else
                objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & Me.g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId.ToString & "', 'Admin400', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
            End If
            Me.m_menuInformation.AddButton(objEkWebMenuButton)
        End If
        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub

    ''' <summary>
    ''' Adds a single properties button for FolderId, then the generic buttons. The button is
    ''' labelled with ObjectPath when that is not blank and with the properties message otherwise.
    ''' </summary>
    Private Sub EkTbfolderConfig()
        Dim objEkWebMenuButton As EkWebMenuButton
        objEkWebMenuButton = New EkWebMenuButton
        ' Convert.ToString turns a Nothing path into an empty string, so Trim does not fail, and a
        ' missing or all-space path takes the message label.
        If (Convert.ToString(m_menuInformation.ObjectPath).Trim <> "") Then
            objEkWebMenuButton.AltText = m_menuInformation.ObjectPath
        Else
            objEkWebMenuButton.AltText = m_refMsg.GetMessage("properties text")
        End If
        objEkWebMenuButton.Icon = m_buttonIcons.Properties
        If (Me.IsUXEnabled) Then
            objEkWebMenuButton.Href = g_appPath & "workarea.aspx?" & GetAutoNavString("") & "&amp;tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId.ToString
            objEkWebMenuButton.OnClick = Me.OpenNewWindow
        Else
            objEkWebMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & Me.g_appPath & "workarea.aspx?" & GetAutoNavString("") & "&amp;tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId.ToString & "', 'Admin400', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
        End If
        ObjectInformation.AddButton(objEkWebMenuButton)


        'Get generic buttons
        Me.EkTbGetGenericButtons()
    End Sub
#End Region
End Class
