' Builds the toolbar buttons for the summary and content-rating menus of the partial EkWebMenu
' class. Each config method reads ids and language from m_menuInformation and checks permissions
' in m_userPermissions. It then creates EkWebMenuButton objects with icons from m_buttonIcons and
' captions from m_refMsg, and passes each one to m_menuInformation.AddButton. A button is wired in
' one of two ways: with IsUXEnabled it gets an Href plus the OpenNewWindow handler, and otherwise
' it gets a javascript EventCommand that calls EkTbWebMenuPopUpWindow. Both methods end by calling
' EkTbGetGenericButtons, so the generic buttons are added after the specific ones.
Imports Jallavik.Cms.Common

Partial Public Class EkWebMenu

    ''' <summary>
    ''' Supplies the FolderId, ObjectId, ObjectLanguage and SelTaxonomyId used in every URL built
    ''' here, and collects each finished button through AddButton.
    ''' </summary>
    Private m_menuInformation As EkWebMenuObjInfo
    ''' <summary>
    ''' Icon set from which each button takes one entry, such as Properties, Add, AddItem or an icon
    ''' for a catalog-entry class.
    ''' </summary>
    Private m_buttonIcons As EkWebMenuButtonIcons
    ''' <summary>
    ''' Late-bound permission lookup indexed by string keys. This file reads "Add" and
    ''' "InMembership" and compares the latter to True and False, so both keys must yield values
    ''' that convert to Boolean.
    ''' </summary>
    Private m_userPermissions As Object

    'Admin app path:
    Private m_refMsg As Common.EkMessageHelper

#Region " EkTbSummaryConfig"
    ''' <summary>
    ''' Adds buttons for the list-summary and single-summary display types. List modes may get a
    ''' page-builder button, one button per catalog product type or one per enabled smart form,
    ''' followed by a properties button. Single summary gets only a properties button, and any other
    ''' display type adds nothing before the generic buttons.
    ''' </summary>
    Private Sub EkTbSummaryConfig()
        Dim EkContentRef As Jallavik.Cms.Content.EkContent = New Jallavik.Cms.Content.EkContent(m_RequestInfo)
        Dim pop_width As Integer = 652
        Dim templates As TemplateData()
        Dim hasIntenalTemplate As Boolean = False
        Dim hasStandardTemplates As Boolean = False
        Dim webMenuButton As EkWebMenuButton
        Dim productManager As Jallavik.Cms.Commerce.IProductType
        Dim typesCollection As Collections.Generic.List(Of Jallavik.Cms.Commerce.ProductTypeData)
        Dim productType As Jallavik.Cms.Commerce.ProductTypeData
        Dim smartForms As XmlConfigData()
        Dim smartForm As XmlConfigData
        Dim smartFormTitle As String

        ' Scans the enabled templates once to learn whether the folder has the internal kind (Type
        ' from 0, SubType from 4), any other kind, or both. These flags decide whether the
        ' page-builder button is added and whether smart-form buttons are offered.
        templates = EkContentRef.GetEnabledTemplatesByFolder(m_menuInformation.FolderId)
        For Each Item As TemplateData In templates
            If Item.Type = CType(0, EkEnumeration.TemplateType) AndAlso Item.SubType = CType(4, EkEnumeration.TemplateSubType) Then
                hasIntenalTemplate = True
            Else
                hasStandardTemplates = True
            End If
            ' Stops as soon as both flags are set. With templates [internal, standard, standard],
            ' for example, the loop ends after the second item. An empty template list leaves both
            ' flags False.
            If (hasIntenalTemplate = True AndAlso hasStandardTemplates = True) Then Exit For
        Next
        ' Both list modes share the add logic and the properties logic below. `Or` evaluates both
        ' comparisons.
        If (DisplayType.DisplayType = DisplayType.ListSummary Or DisplayType.DisplayType = DisplayType.ListSummaryRecursive) Then
            If (Not SkipAddButton()) Then
                ' Add buttons require the Add permission, a folder that is not a forum, and either
                ' a non-membership user or membership editing allowed by the request info. The
                ' `And` operators evaluate every operand, so IsForumFolder runs even when Add is
                ' False.
                If m_userPermissions("Add") And (Not (EkContentRef.IsForumFolder(m_menuInformation.FolderId))) And ((m_userPermissions("InMembership") = False) Or (m_userPermissions("InMembership") = True And m_RequestInfo.AllowMembershipEdit)) Then
                    If (m_userPermissions("InMembership") = False) Then
                        ' The page-builder wizard button is offered only to non-membership users,
                        ' and only in folders that have the internal template.
                        If (hasIntenalTemplate = True) Then
                            webMenuButton = New EkWebMenuButton
                            webMenuButton.AltText = m_refMsg.GetMessage("add page title")
                            webMenuButton.Icon = m_buttonIcons.Add
                            ' When a taxonomy is selected, the wizard also receives defaulttaxid.
                            ' If the MenuType check is True in that case, no EventCommand is set,
                            ' but the button is still added.
                            If m_menuInformation.SelTaxonomyId > 0 Then
                                If Not (MenuType.Awesomizer) Then
                                    webMenuButton.EventCommand = "javascript:return Jallavik.PageBuilder.Wizards.showAddPage({mode: 'add', folderId: " & m_menuInformation.FolderId.ToString() & ", language: " & m_menuInformation.ObjectLanguage & ", defaulttaxid: " & m_menuInformation.SelTaxonomyId & "})"
                                End If
                            Else
                                webMenuButton.EventCommand = "javascript:return Jallavik.PageBuilder.Wizards.showAddPage({mode: 'add', folderId: " & m_menuInformation.FolderId.ToString() & ", language: " & m_menuInformation.ObjectLanguage & "})"
                            End If
                            m_menuInformation.AddButton(webMenuButton)
                        End If
                    End If
                    ' Catalog-entry content gets one button per product type assigned to the
                    ' folder, in place of smart-form buttons. An empty type list adds no buttons
                    ' here.
                    If (SelectedContentType = EkEnumeration.CMSContentType.CatalogEntry) Then
                        productManager = ObjectFactory.GetProductType(m_RequestInfo)
                        typesCollection = productManager.GetFolderProductTypeList(m_menuInformation.FolderId)

                        For Each productType In typesCollection
                            webMenuButton = New EkWebMenuButton
                            webMenuButton.AltText = m_refMsg.GetMessage("add new catalog entry") & " " & productType.Title
                            ' The icon follows the entry class, and any unlisted class falls back
                            ' to the Product icon.
                            Select Case productType.EntryClass
                                Case EkEnumeration.CatalogEntryType.Bundle
                                    webMenuButton.Icon = m_buttonIcons.Bundle
                                Case EkEnumeration.CatalogEntryType.ComplexProduct
                                    webMenuButton.Icon = m_buttonIcons.ComplexProduct
                                Case EkEnumeration.CatalogEntryType.Kit
                                    webMenuButton.Icon = m_buttonIcons.Kit
                                Case EkEnumeration.CatalogEntryType.Product
                                    webMenuButton.Icon = m_buttonIcons.Product
                                Case EkEnumeration.CatalogEntryType.SubscriptionProduct
                                    webMenuButton.Icon = m_buttonIcons.SubscriptionProduct
                                Case Else
                                    webMenuButton.Icon = m_buttonIcons.Product
                            End Select
                            If (IsUXEnabled) Then
                                ' xid carries the product type id so the editor opens for that
                                ' type. The popup variant passes pop_width where most other
                                ' buttons pass g_Height.
                                webMenuButton.Href = g_appPath & "commerce/CatalogEntry.aspx?incontext=true&LangType=" & m_menuInformation.ObjectLanguage & "&type=add&createtask=1&id=" & m_menuInformation.FolderId & "&xid=" & productType.Id
                                webMenuButton.OnClick = OpenNewWindow
                            Else
                                webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "commerce/CatalogEntry.aspx?incontext=true&LangType=" & m_menuInformation.ObjectLanguage & "&type=add&createtask=1&id=" & m_menuInformation.FolderId & "&xid=" & productType.Id & "', 'Add'," & Me.g_Width & "," & pop_width & ", 1, 1);return false;"
                            End If
                            m_menuInformation.AddButton(webMenuButton)
                        Next
                    Else
                        ' Within this branch the display type is always one of the two list modes,
                        ' so the left operand always holds. The jump therefore happens exactly
                        ' when no standard template was found. It skips the smart-form buttons but
                        ' still reaches the properties button.
                        If (Not (DisplayType.DisplayType <> DisplayType.ListSummary AndAlso DisplayType.DisplayType <> DisplayType.ListSummaryRecursive)) AndAlso (Not hasStandardTemplates) Then GoTo EkTbSummaryConfigFinish
                        smartForms = EkContentRef.GetEnabledXmlConfigsByFolder(m_menuInformation.FolderId)

                        ' Adds one button per enabled smart form. An entry with Id 0 gets a
                        ' generic add-content caption, while the others are titled by their smart
                        ' form.
                        For Each smartForm In smartForms
                            ' The entry with Id 0 is offered to every user, and the other smart
                            ' forms only when IsMembershipUser() returns False. `Or` calls
                            ' IsMembershipUser even when Id is 0.
                            If (smartForm.Id = 0 Or IsMembershipUser() = False) Then
                                webMenuButton = New EkWebMenuButton
                                webMenuButton.Icon = m_buttonIcons.AddItem

                                ' For Id 0, the caption message differs between ListSummary and
                                ' the recursive mode. A smart form titled "News", for example,
                                ' gets the webMenuAddContentSmartForm message followed by ":
                                ' News". Every caption passes through GetAddButtonText.
                                If (smartForm.Id = 0) Then
                                    If (DisplayType.DisplayType = DisplayType.ListSummary) Then
                                        smartFormTitle = GetAddButtonText(m_refMsg.GetMessage("add new content to collection"))
                                    Else
                                        smartFormTitle = GetAddButtonText(m_refMsg.GetMessage("add content page title"))
                                    End If
                                Else
                                    smartFormTitle = GetAddButtonText(m_refMsg.GetMessage("webMenuAddContentSmartForm") & ": " & smartForm.Title)
                                End If
                                webMenuButton.AltText = smartFormTitle

                                ' ListSummary adds content directly into this folder through the
                                ' membership page or editarea. The recursive mode instead opens
                                ' selectfolder with listfolderfor=listsummary, so a folder is
                                ' chosen first.
                                If (DisplayType.DisplayType = DisplayType.ListSummary) Then
                                    ' Membership users go to membership_add_content, whose
                                    ' cacheidentifier is g_ekCacheIdentifier with the folder id
                                    ' appended. Its popup passes pop_width where the editarea
                                    ' popups pass g_Height.
                                    If (m_userPermissions("InMembership") = True) Then
                                        If (IsUXEnabled) Then
                                            webMenuButton.Href = g_appPath & "membership_add_content.aspx?mode=add&amp;mode_id=" & m_menuInformation.FolderId & "&amp;cacheidentifier=" & g_ekCacheIdentifier & m_menuInformation.FolderId & "&amp;lang_id=" & m_menuInformation.ObjectLanguage & "&amp;xid=" & smartForm.Id
                                            webMenuButton.OnClick = OpenNewWindow
                                        Else
                                            webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "membership_add_content.aspx?mode=add&amp;mode_id=" & m_menuInformation.FolderId & "&amp;cacheidentifier=" & g_ekCacheIdentifier & m_menuInformation.FolderId & "&amp;lang_id=" & m_menuInformation.ObjectLanguage & "&amp;xid=" & smartForm.Id & "', 'Add'," & Me.g_Width & "," & pop_width & ", 1, 1);return false;"
                                        End If

                                    ElseIf (m_menuInformation.SelTaxonomyId <> -1) Then
                                        ' A taxonomy id other than -1 is forwarded as
                                        ' SelTaxonomyID, and -1 falls through to the plain
                                        ' editarea URL below.
                                        If (IsUXEnabled) Then
                                            webMenuButton.Href = g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;id=" & m_menuInformation.FolderId & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;type=add&amp;pullapproval=&amp;xid=" & smartForm.Id
                                            webMenuButton.OnClick = OpenNewWindow
                                        Else
                                            webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;id=" & m_menuInformation.FolderId & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;type=add&amp;pullapproval=&amp;xid=" & smartForm.Id & "', 'Add'," & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                                        End If

                                    ElseIf (IsUXEnabled) Then
                                        webMenuButton.Href = g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;id=" & m_menuInformation.FolderId & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;type=add&amp;pullapproval=&amp;xid=" & smartForm.Id
                                        webMenuButton.OnClick = OpenNewWindow
                                    Else
                                        webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "editarea.aspx?LangType=" & m_menuInformation.ObjectLanguage & "&amp;id=" & m_menuInformation.FolderId & "&amp;cacheidentifier=" & g_ekCacheIdentifier & "&amp;type=add&amp;pullapproval=&amp;xid=" & smartForm.Id & "', 'Add'," & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                                    End If

                                ElseIf (m_menuInformation.SelTaxonomyId > 0) Then
                                    ' The recursive mode forwards only a taxonomy id above 0, so
                                    ' both 0 and -1 take the URL without SelTaxonomyID.
                                    If (IsUXEnabled) Then
                                        webMenuButton.Href = g_appPath & "selectfolder.aspx?browser=0&listfolderfor=listsummary&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;folderid=" & m_menuInformation.FolderId & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;xid=" & smartForm.Id
                                        webMenuButton.OnClick = OpenNewWindow
                                    Else
                                        webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "selectfolder.aspx?browser=0&listfolderfor=listsummary&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;folderid=" & m_menuInformation.FolderId & "&amp;SelTaxonomyID=" & m_menuInformation.SelTaxonomyId & "&amp;xid=" & smartForm.Id & "', 'Add', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                                    End If
                                Else
                                    If (IsUXEnabled) Then
                                        webMenuButton.Href = g_appPath & "selectfolder.aspx?browser=0&listfolderfor=listsummary&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;folderid=" & m_menuInformation.FolderId & "&amp;xid=" & smartForm.Id
                                        webMenuButton.OnClick = OpenNewWindow
                                    Else
                                        webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "selectfolder.aspx?browser=0&listfolderfor=listsummary&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;folderid=" & m_menuInformation.FolderId & "&amp;xid=" & smartForm.Id & "', 'Add', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                                    End If
                                End If
                                ' Each qualifying smart form adds its own button, and forms
                                ' filtered out by the membership check add none.
                                m_menuInformation.AddButton(webMenuButton)
                            End If
                        Next
                    End If
                End If
            End If
' Reached either after the add section or by the GoTo above. List modes always arrive here, even
' when SkipAddButton or the permission check left out the add buttons.
EkTbSummaryConfigFinish:
            ' The folder properties button goes only to non-membership users and targets the
            ' folder id with action ViewContentByCategory.
            If (m_userPermissions("InMembership") = False) Then
                webMenuButton = New EkWebMenuButton
                webMenuButton.AltText = m_refMsg.GetMessage("properties text")
                webMenuButton.Icon = m_buttonIcons.Properties
                If (IsUXEnabled) Then
                    webMenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId
                    webMenuButton.OnClick = OpenNewWindow
                Else
                    webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId & "', 'Admin400', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
                End If
                m_menuInformation.AddButton(webMenuButton)
            End If
        ElseIf (DisplayType.DisplayType = DisplayType.SingleSummary) Then
            ' Single summary gets one properties button for the content item itself (ObjectId,
            ' action View), with no membership check.
            webMenuButton = New EkWebMenuButton
            webMenuButton.AltText = m_refMsg.GetMessage("properties text")
            webMenuButton.Icon = m_buttonIcons.Properties

            If (IsUXEnabled) Then
                webMenuButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=View&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage
                webMenuButton.OnClick = OpenNewWindow
            Else
                webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & GetAutoNavString("") & "&amp;action=View&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "', 'Admin400', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
            End If
            m_menuInformation.AddButton(webMenuButton)
        End If
        ' Every path through the method reaches this call, so the generic buttons come after the
        ' mode-specific ones.
        EkTbGetGenericButtons()
    End Sub
#End Region

#Region " EkTbContentRatingConfig"
    ''' <summary>
    ''' Adds a statistics-report button for the current content item when ObjectId is above 0. For
    ''' an id of 0 or below, only the generic buttons are added.
    ''' </summary>
    Private Sub EkTbContentRatingConfig()
        Dim webMenuButton As EkWebMenuButton
        If (m_menuInformation.ObjectId > 0) Then
            webMenuButton = New EkWebMenuButton
            webMenuButton.Icon = m_buttonIcons.ContentRating

            If (IsUXEnabled) Then
                ' Opens the ContentStatistics page through workarea, passing the content id and
                ' language.
                webMenuButton.Href = g_appPath & "workarea.aspx?page=ContentStatistics.aspx&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage
                webMenuButton.OnClick = OpenNewWindow
            Else
                webMenuButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=ContentStatistics.aspx&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "', 'Admin400', " & Me.g_Width & "," & Me.g_Height & ", 1, 1);return false;"
            End If
            webMenuButton.AltText = m_refMsg.GetMessage("btn View Advanced Report")
            m_menuInformation.AddButton(webMenuButton)
        End If
        ' Runs whether or not the report button was added.
        EkTbGetGenericButtons()
    End Sub
#End Region

End Class
