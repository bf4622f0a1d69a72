' Decides whether the editing toolbar should be drawn for the current control, returning True only
' when the visitor passes the cookie login check and holds the permission that the control's
' display type calls for. A single function branches on DisplayType.DisplayType. Each branch
' builds an EkContent and/or EkSite from m_RequestInfo, fetches a permission collection into
' m_userPermissions and tests keys such as Edit, Add or InMembership. Several branches also
' resolve m_menuInformation.FolderId from ObjectPath, and many gate their later steps on
' m_strError staying empty. The content and site references, the permissions and any resolved
' folder id are left in the instance's fields, and AddText may be filled from the menu
' information.
Imports Jallavik.Cms
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework.UI.Tabs
Imports System.Web
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Framework.ApplicationState
Imports Jallavik.Cms.Framework.Settings
Imports CPLatest = Jallavik.Cms.Framework.Settings.ContentProvider.Latest


Partial Public Class EkWebMenu

#Region "EkTbDrawToolBar"
    ''' <summary>
    ''' Returns True when the toolbar should be shown. The result starts as False and only a
    ''' matching display type with a granted permission changes it, so a display type not listed
    ''' below, or a failed login check, yields False.
    ''' </summary>
    Private Function EkTbDrawToolbar() As Boolean

        Dim result As Boolean = False

        ' Nothing else is checked unless the cookie login test passes, because all of the
        ' permission logic sits inside this block.
        If EkTbCookieLoginInfo() Then
            ' An explicitly set AddText wins; the menu information value is copied only when
            ' AddText is empty and the menu value itself is non-empty.
            If String.IsNullOrEmpty(AddText) Then
                If (m_menuInformation IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_menuInformation.AddText)) Then
                    AddText = m_menuInformation.AddText
                End If
            End If

            Dim siteRef As EkSite

            ' Content, Form and Poll share one rule set, checked against a single content item
            ' identified by the menu information.
            If DisplayType.DisplayType = DisplayType.Content Or DisplayType.DisplayType = DisplayType.Form Or DisplayType.DisplayType = DisplayType.Poll Then
                Try
                    ' For a membership user viewing Content, a content reference is created only
                    ' if none exists yet; any exception here is swallowed so the checks below
                    ' still run.
                    If DisplayType.DisplayType = DisplayType.Content And m_RequestInfo.IsMembershipUser = 1 Then
                        If (m_objContRef Is Nothing) Then
                            m_objContRef = New EkContent(m_RequestInfo)
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' With an empty object title this branch does nothing, so the result stays False.
                If m_menuInformation.ObjectTitle <> "" Then
                    m_objContRef = New EkContent(m_RequestInfo)
                    ' When the item's language differs from the request's original language, the
                    ' toolbar depends on folder Add permission rather than on item rights; for
                    ' example, ObjectLanguage 2 against OriginalLanguageId 1 tests Add on
                    ' FolderId.
                    If m_menuInformation.ObjectLanguage <> m_RequestInfo.OriginalLanguageId Then
                        siteRef = New EkSite(m_RequestInfo)
                        m_userPermissions = siteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                        If (m_userPermissions("Add")) Then
                            result = True
                        End If
                    Else
                        ' In the same-language case, per-item permissions come from CanIv2_0 for
                        ' ObjectId with the content permission type.
                        m_userPermissions = m_objContRef.CanIv2_0(m_menuInformation.ObjectId, "content")
                        If Len(m_strError) <= 0 Then
                            ' EkTbGenerateBorder is called before any permission flag is read, so
                            ' it runs whenever m_strError is empty, and a False result from it
                            ' keeps the toolbar hidden even if the user holds every right. Any one
                            ' of the six flags below is enough, each converted with CBool.
                            If EkTbGenerateBorder() Then
                                If (CBool(m_userPermissions("CanIEdit")) _
                                      Or CBool(m_userPermissions("CanIApprove")) _
                                      Or CBool(m_userPermissions("CanIPreview")) _
                                      Or CBool(m_userPermissions("CanIHistory")) _
                                      Or CBool(m_userPermissions("CanIDelete")) _
                                      Or CBool(m_userPermissions("SeeProperties"))) Then
                                    result = True
                                End If

                            End If
                        End If
                    End If

                End If
            ElseIf DisplayType.DisplayType = DisplayType.Collection Then
                m_objContRef = New EkContent(m_RequestInfo)
                ' Collections use the collections permission type, and only CanIEditCollections
                ' matters; the site reference is created only once that right is granted.
                m_userPermissions = m_objContRef.CanIv2_0(m_menuInformation.ObjectId, "collections")
                If Len(m_strError) <= 0 Then
                    If m_userPermissions("CanIEditCollections") Then
                        m_obSiteRef = New EkSite(m_RequestInfo)
                        result = True
                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.ListSummary Or DisplayType.DisplayType = DisplayType.ListSummaryRecursive Or DisplayType.DisplayType = DisplayType.SingleSummary Then
                m_objContRef = New EkContent(m_RequestInfo)

                ' For summaries, a non-empty ObjectPath always replaces FolderId with the top
                ' folder resolved from that path, and this happens before folder permissions are
                ' read.
                If Not String.IsNullOrEmpty(m_menuInformation.ObjectPath) Then
                    m_menuInformation.FolderId = m_objContRef.GetTopFolderIDFromFolderPath(m_menuInformation.ObjectPath)
                End If

                If Len(m_strError) <= 0 Then
                    m_obSiteRef = New EkSite(m_RequestInfo)
                    m_userPermissions = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                    If Len(m_strError) <= 0 Then
                        ' Edit is required; users in membership get the toolbar only on list
                        ' summaries. Example: with Edit True and InMembership True, ListSummary or
                        ' ListSummaryRecursive gives True but SingleSummary gives False; with
                        ' InMembership False, all three pass.
                        If (m_userPermissions("Edit")) AndAlso _
                            ((m_userPermissions("InMembership") = False) Or _
                            (m_userPermissions("InMembership") = True And _
                            (DisplayType.DisplayType = DisplayType.ListSummary Or DisplayType.DisplayType = DisplayType.ListSummaryRecursive))) Then
                            result = True
                        End If

                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.Folder Then
                m_objContRef = New EkContent(m_RequestInfo)
                ' Unlike summaries, the path is consulted only when FolderId is -1, so any other
                ' folder id is kept as given.
                If m_menuInformation.FolderId = -1 Then
                    m_menuInformation.FolderId = m_objContRef.GetTopFolderIDFromFolderPath(Me.m_menuInformation.ObjectPath)
                End If
                If Len(m_strError) <= 0 Then
                    m_obSiteRef = New EkSite(m_RequestInfo)
                    m_userPermissions = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                    If Len(m_strError) <= 0 Then
                        If (m_userPermissions("Edit")) Then
                            result = True
                        End If
                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.Menu Then
                ' Menu uses the same folder resolution and Edit check as Folder.
                m_objContRef = New EkContent(m_RequestInfo)
                If m_menuInformation.FolderId = -1 Then
                    m_menuInformation.FolderId = m_objContRef.GetTopFolderIDFromFolderPath(Me.m_menuInformation.ObjectPath)
                End If
                If Len(m_strError) <= 0 Then
                    m_obSiteRef = New EkSite(m_RequestInfo)
                    m_userPermissions = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                    If Len(m_strError) <= 0 Then
                        If (m_userPermissions("Edit")) Then
                            result = True
                        End If
                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.BlogRoll Or DisplayType.DisplayType = DisplayType.BlogCategories Then
                ' Blog roll and blog categories read FolderId as given, without resolving a path,
                ' and need Edit on that folder.
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                If Len(m_strError) <= 0 Then
                    If (m_userPermissions("Edit")) Then
                        result = True
                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.BusinessRule Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                ' Business rules fetch permissions for folder id 0 and show the toolbar to any
                ' user not in membership, whatever their edit rights.
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If Len(m_strError) <= 0 Then
                    If m_userPermissions("InMembership") = False Then
                        result = True
                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.BlogEntries Then
                m_objContRef = New EkContent(m_RequestInfo)
                ' m_strError is checked right after the content reference is created; blog entries
                ' then need both Edit and InMembership False.
                If Len(m_strError) <= 0 Then
                    m_obSiteRef = New EkSite(m_RequestInfo)
                    m_userPermissions = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                    If Len(m_strError) <= 0 Then
                        If (m_userPermissions("Edit")) AndAlso (m_userPermissions("InMembership") = False) Then
                            result = True
                        End If
                    End If
                End If
            ElseIf DisplayType.DisplayType = DisplayType.AnalyticsTracker Then
                ' From here on, each display type repeats one test: permissions for folder id 0,
                ' with the toolbar shown only when InMembership is False. Unlike the business rule
                ' branch, these branches do not consult m_strError.
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.ContentRating Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.ContentFlagging Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.ContentList Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.Taxonomy Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.Image Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.CommunityProfile Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.CommunityMessaging Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.CommunityInvite Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.CommunityUserSearch Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.SocialBar Then
                m_obSiteRef = New EkSite(m_RequestInfo)
                m_userPermissions = m_obSiteRef.GetPermissions(0, 0, "folder")
                If m_userPermissions("InMembership") = False Then
                    result = True
                End If
            ElseIf DisplayType.DisplayType = DisplayType.Product Then
                ' Products follow the same rules as Content, including the membership-user setup,
                ' the empty-title exit, the language check and the six item flags.
                Try
                    If DisplayType.DisplayType = DisplayType.Product And m_RequestInfo.IsMembershipUser = 1 Then
                        If (m_objContRef Is Nothing) Then
                            m_objContRef = New EkContent(m_RequestInfo)
                        End If
                    End If
                Catch ex As Exception
                End Try
                If m_menuInformation.ObjectTitle <> "" Then
                    m_objContRef = New EkContent(m_RequestInfo)
                    If m_menuInformation.ObjectLanguage <> m_RequestInfo.OriginalLanguageId Then
                        siteRef = New EkSite(m_RequestInfo)
                        m_userPermissions = siteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
                        If (m_userPermissions("Add")) Then
                            result = True
                        End If
                    Else
                        ' As for content, CanIv2_0 is called with the content permission type, so
                        ' a product's rights come from the same per-item keys.
                        m_userPermissions = m_objContRef.CanIv2_0(m_menuInformation.ObjectId, "content")
                        If Len(m_strError) <= 0 Then
                            If EkTbGenerateBorder() Then
                                If (CBool(m_userPermissions("CanIEdit")) _
                                      Or CBool(m_userPermissions("CanIApprove")) _
                                      Or CBool(m_userPermissions("CanIPreview")) _
                                      Or CBool(m_userPermissions("CanIHistory")) _
                                      Or CBool(m_userPermissions("CanIDelete")) _
                                      Or CBool(m_userPermissions("SeeProperties"))) Then
                                    result = True
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The caller receives only the Boolean; the permission collection, the content and site
        ' references and any resolved FolderId stay in the fields assigned above.
        Return result
    End Function

#End Region


End Class
