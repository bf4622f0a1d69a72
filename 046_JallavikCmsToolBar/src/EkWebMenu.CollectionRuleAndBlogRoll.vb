' Builds the toolbar menu buttons for three kinds of object: a content collection, a business rule
' set and a blog roll folder. Each method reads the current object from m_menuInformation and
' checks what the user may do through the content or site API. It then adds buttons with
' m_menuInformation.AddButton and finishes with EkTbGetGenericButtons, so the generic buttons come
' after the specific ones. Every button has two forms: with IsUXEnabled it gets an Href and the
' OpenNewWindow click handler, and otherwise an EventCommand script opens the same workarea page
' in a popup sized by g_Width and g_Height. The methods share the two API fields and read
' m_strError after API calls to decide whether to stop.
Imports Jallavik.Cms.Published.Framework
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Extensions.DynamicParameters
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.ObjectFactory
Imports System.Web

Partial Public Class EkWebMenu

#Region "properties"

#Region "MsgHelper"

#End Region

    ''' <summary>
    ''' Content API used for the collection lookup and the role checks. EkTbBusinessRuleConfig
    ''' creates it from m_RequestInfo when it is still Nothing, while EkTbCollectionConfig uses it
    ''' as it stands.
    ''' </summary>
    Private m_objContRef As Content.EkContent
    ''' <summary>
    ''' Site API that returns folder permission tables. No method here creates it, so it must be
    ''' assigned before EkTbCollectionConfig or EkTbBlogRollConfig runs.
    ''' </summary>
    Private m_obSiteRef As Site.EkSite

#End Region

    ''' <summary>
    ''' Adds up to three collection buttons in this order: add new content (only with the folder's
    ''' Add permission), add existing items, then properties, followed by the generic buttons. If
    ''' the collection is not found, or if either API call leaves text in m_strError, the method
    ''' returns before adding anything, generic buttons included.
    ''' </summary>
    Private Sub EkTbCollectionConfig()
        Dim collRef As New Collection
        Dim tempPermissions As New Collections.Hashtable
        Dim btn As EkWebMenuButton
        Dim strParms As String = ""

        ' The collection comes back keyed by name, and the code below reads ApprovalRequired,
        ' Status, FolderID, Recursive, ChildFoldersExist and CollectionTitle from it. cmsPreview
        ' is passed through so the lookup follows the current preview mode.
        collRef = m_objContRef.GetEcmCollectionByID(m_menuInformation.ObjectId, False, cmsPreview, Me.m_strError, False, False, False, "", "")
        If (Not collRef Is Nothing) Then
            If Len(m_strError) > 0 Then
                Exit Sub
            End If

            ' On collections that need approval, the status decides the extra query string. "A"
            ' asks the editor to check out, and "O" passes status=o. Status holds one value, so at
            ' most one of the two is added. The value starts with "&amp;" so it can be appended
            ' after any other parameter.
            If collRef("ApprovalRequired") = True AndAlso collRef("Status") = "A" Then
                strParms = "&amp;checkout=true"
            End If

            If collRef("ApprovalRequired") = True AndAlso collRef("Status") = "O" Then
                strParms = strParms & "&amp;status=o"
            End If

            ' A negative FolderId marks the menu's folder as not yet known, so the collection's
            ' own folder is filled in. A folder that is already set is kept.
            If m_menuInformation.FolderId < 0 Then
                m_menuInformation.FolderId = CLng(collRef("FolderID"))
            End If

            ' Permissions come from the collection's folder rather than from
            ' m_menuInformation.FolderId, so they match the folder the new content will be created
            ' in.
            tempPermissions = m_obSiteRef.GetPermissions(CLng(collRef("FolderID")), 0, "folder")
            If Len(m_strError) > 0 Then
                Exit Sub
            End If

            ' A missing "Add" key reads as Nothing, which CBool turns into False, so no add button
            ' is shown.
            If CBool(tempPermissions("Add")) Then
                'add
                btn = New EkWebMenuButton
                btn.Icon = m_buttonIcons.AddItem
                btn.AltText = GetAddButtonText(m_refMsg.GetMessage("add new content to collection"))
                ' A recursive collection whose folder has child folders opens collectiontree.aspx
                ' so the editor can pick a target folder. Otherwise editarea.aspx adds straight
                ' into the collection's folder. And does not short-circuit, so both values are
                ' read every time.
                If (collRef("Recursive") = 1 And collRef("ChildFoldersExist")) Then
                    ' A SelTaxonomyId of -1 means no taxonomy is selected. Any other value is
                    ' passed on as SelTaxonomyID so the new item can be linked to it.
                    If m_menuInformation.SelTaxonomyId <> -1 Then
                        If (IsUXEnabled) Then
                            btn.Href = g_appPath & "collectiontree.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;action=AddLink&noworkarea=1&amp;folderid=" & collRef("FolderID") & "&amp;nid=" & m_menuInformation.ObjectId & strParms
                            btn.OnClick = OpenNewWindow
                        Else
                            ' The script ends with return false so the element's own click action
                            ' does not run after the popup opens.
                            btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "collectiontree.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;action=AddLink&noworkarea=1&amp;folderid=" & collRef("FolderID") & "&amp;nid=" & m_menuInformation.ObjectId & strParms & "', 'Add', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    Else
                        If (IsUXEnabled) Then
                            btn.Href = g_appPath & "collectiontree.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;action=AddLink&noworkarea=1&amp;folderid=" & collRef("FolderID") & "&amp;nid=" & m_menuInformation.ObjectId & strParms
                            btn.OnClick = OpenNewWindow
                        Else
                            btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "collectiontree.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;action=AddLink&noworkarea=1&amp;folderid=" & collRef("FolderID") & "&amp;nid=" & m_menuInformation.ObjectId & strParms & "', 'Add', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    End If
                Else
                    If m_menuInformation.SelTaxonomyId <> -1 Then
                        If (IsUXEnabled) Then
                            ' Example: ObjectId 42, FolderID 7, no taxonomy and no approval give
                            ' "type=add&amp;id=7&amp;mycollection=42" after LangType and
                            ' cacheidentifier, so the editor opens on folder 7 and the new content
                            ' joins collection 42.
                            btn.Href = g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;type=add&amp;id=" & collRef("FolderID") & "&amp;mycollection=" & m_menuInformation.ObjectId & strParms
                            btn.OnClick = OpenNewWindow
                        Else
                            btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;type=add&amp;id=" & collRef("FolderID") & "&amp;mycollection=" & m_menuInformation.ObjectId & strParms & "', 'Add', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    Else
                        If (IsUXEnabled) Then
                            btn.Href = g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;type=add&amp;id=" & collRef("FolderID") & "&amp;mycollection=" & m_menuInformation.ObjectId & strParms
                            btn.OnClick = OpenNewWindow
                        Else
                            btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;type=add&amp;id=" & collRef("FolderID") & "&amp;mycollection=" & m_menuInformation.ObjectId & strParms & "', 'Add', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                        End If
                    End If
                End If
                m_menuInformation.AddButton(btn)
            End If
            'add items
            btn = New EkWebMenuButton
            btn.Icon = m_buttonIcons.AddToCollection
            If (IsUXEnabled) Then
                ' This link goes to collections.aspx with action=AddLink and the collection id as
                ' nid, so existing content can be linked in rather than new content created.
                btn.Href = g_appPath & "collections.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;action=AddLink" & Me.GetAutoNavString("") & "&amp;nid=" & m_menuInformation.ObjectId & "&amp;folderid=" & collRef("FolderID") & strParms & "&noworkarea=1"
                btn.OnClick = OpenNewWindow
            Else
                btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "collections.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;action=AddLink" & Me.GetAutoNavString("") & "&amp;nid=" & m_menuInformation.ObjectId & "&amp;folderid=" & collRef("FolderID") & strParms & "&noworkarea=1', 'AddItems', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            btn.AltText = m_refMsg.GetMessage("add collection items")
            m_menuInformation.AddButton(btn)
            'admin400
            btn = New EkWebMenuButton
            ' When the menu shows text, the label carries the collection title. Icon-only menus
            ' use the shorter properties text.
            If m_RequestInfo.MenuDisplay = EkEnumeration.WebMenuDisplay.WithText Then
                btn.AltText = m_refMsg.GetMessage("generic title label") & " " & collRef("CollectionTitle")
            Else
                btn.AltText = m_refMsg.GetMessage("properties text")
            End If
            btn.Icon = m_buttonIcons.Properties
            If (IsUXEnabled) Then
                ' The properties page loads collections.aspx inside workarea.aspx with action=View
                ' for this collection id and its folder, keeping any approval parameters in
                ' strParms.
                btn.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=collections.aspx" & Me.GetAutoNavString("") & "&amp;action=View&amp;nid=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;folderid=" & collRef("FolderID") & strParms
                btn.OnClick = OpenNewWindow
            Else
                btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=collections.aspx" & Me.GetAutoNavString("") & "&amp;action=View&amp;nid=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;folderid=" & collRef("FolderID") & strParms & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            m_menuInformation.AddButton(btn)
            ' Generic buttons are added after the collection-specific ones, so they appear last.
            EkTbGetGenericButtons()
            tempPermissions = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Shows a rule set button only to users who are CMS administrators or members of the rule set
    ''' administrators role. Other users get only the generic buttons, which are added in every
    ''' case.
    ''' </summary>
    Private Sub EkTbBusinessRuleConfig()
        If m_objContRef Is Nothing Then
            m_objContRef = New Content.EkContent(m_RequestInfo)
        End If
        ' IsAllowed with the "users" and "IsAdmin" arguments returns the admin flag, which CBool
        ' converts.
        Dim isUserAdmin As Boolean = CBool(m_objContRef.IsAllowed(0, 0, "users", "IsAdmin", 0))
        Dim isUsrInRuleSetAdminRole As Boolean = m_objContRef.IsARoleMember(EkEnumeration.CmsRoleIds.RuleSetAdministrators, m_RequestInfo.UserId, False)
        If ((isUsrInRuleSetAdminRole) Or (isUserAdmin)) Then
            Dim btn As New EkWebMenuButton
            btn.Icon = m_buttonIcons.BusinessRule
            ' An ObjectId of 0 means the rule set does not exist yet, so the button opens the
            ' create page with the object title as its identifier. Any other id opens the existing
            ' rule set for viewing.
            If m_menuInformation.ObjectId = 0 Then
                If (IsUXEnabled) Then
                    btn.Href = g_appPath & "workarea.aspx?page=businessrules/ruleset.aspx&amp;action=Add&amp;identifier=" & HttpUtility.UrlEncode(m_menuInformation.ObjectTitle) & "&amp;LangType=" & m_menuInformation.ObjectLanguage
                    btn.OnClick = OpenNewWindow
                Else
                    ' The title is URL-encoded for the query string and then JavaScript-encoded
                    ' because it sits inside a single-quoted script string. The Href form needs
                    ' only URL encoding.
                    btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=businessrules/ruleset.aspx&amp;action=Add&amp;identifier=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(m_menuInformation.ObjectTitle)) & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If
                btn.AltText = m_refMsg.GetMessage("btn Create New")
            Else
                If (IsUXEnabled) Then
                    btn.Href = g_appPath & "workarea.aspx?page=businessrules/ruleset.aspx&amp;action=View&amp;id=" & m_menuInformation.ObjectId.ToString & "&amp;LangType=" & m_menuInformation.ObjectLanguage
                    btn.OnClick = OpenNewWindow
                Else
                    btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=businessrules/ruleset.aspx&amp;action=View&amp;id=" & m_menuInformation.ObjectId.ToString & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
                End If
                btn.AltText = m_refMsg.GetMessage("generic edit title")
            End If
            m_menuInformation.AddButton(btn)
        End If

        EkTbGetGenericButtons()
    End Sub


    ''' <summary>
    ''' Builds the blog roll buttons from the permissions of m_menuInformation.FolderId, which must
    ''' already be set. With EditFolders permission the user gets an edit-folder button and a folder
    ''' properties button, both opening the blogroll pane. Otherwise there is only a properties
    ''' button that lists the folder's content by category. An error after the permission lookup
    ''' ends the method with no buttons.
    ''' </summary>
    Private Sub EkTbBlogRollConfig()
        Dim tempPermissions As New Collections.Hashtable
        Dim btn As EkWebMenuButton

        tempPermissions = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
        If Len(m_strError) > 0 Then
            Exit Sub
        End If

        If CBool(tempPermissions("EditFolders")) = True Then
            btn = New EkWebMenuButton
            btn.Icon = m_buttonIcons.BlogPost
            If (IsUXEnabled) Then
                btn.Href = g_appPath & "workarea.aspx?page=content.aspx&amp;TreeVisible=Content&amp;action=EditFolder&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogroll"
                btn.OnClick = OpenNewWindow
            Else
                btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx&amp;TreeVisible=Content&amp;action=EditFolder&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogroll', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            btn.AltText = m_refMsg.GetMessage("generic add title")
            m_menuInformation.AddButton(btn)

            btn = New EkWebMenuButton
            btn.Icon = m_buttonIcons.Properties
            If (IsUXEnabled) Then
                btn.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & Me.GetAutoNavString("") & "&amp;action=ViewFolder&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogroll"
                btn.OnClick = OpenNewWindow
            Else
                btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & Me.GetAutoNavString("") & "&amp;action=ViewFolder&amp;id=" & m_menuInformation.FolderId.ToString & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogroll', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            btn.AltText = m_refMsg.GetMessage("properties text")
            m_menuInformation.AddButton(btn)
        Else
            ' This fallback button has no edit action. It opens ViewContentByCategory for the
            ' folder instead of the blogroll pane.
            btn = New EkWebMenuButton
            btn.AltText = m_refMsg.GetMessage("properties text")
            btn.Icon = m_buttonIcons.Properties
            If (IsUXEnabled) Then
                btn.Href = g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx" & Me.GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId
                btn.OnClick = OpenNewWindow
            Else
                btn.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx" & Me.GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            m_menuInformation.AddButton(btn)
        End If

        ' Generic buttons follow whichever branch ran.
        EkTbGetGenericButtons()
        tempPermissions = Nothing
    End Sub

End Class
