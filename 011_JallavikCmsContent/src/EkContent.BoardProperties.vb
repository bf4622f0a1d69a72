' Saves the edited properties of an existing folder. It checks the caller's rights and rejects a
' duplicate sibling name, then writes the folder row. After that it reconciles the folder's
' template link, blog settings, and its metadata, sitemap-path and XML-configuration inheritance
' against the values stored before the write, pushing inheritance changes down the subtree through
' recursive helpers. The caller's cFolder collection is changed in place: FolderType, ParentID,
' InheritMetadataFrom and TemplateFileName are replaced with normalised values. cCurrentData, read
' once at the start, is the "before" side of every comparison. cParentData is loaded only when
' needed and reused once it holds data. A second public method gates folder preapproval updates on
' the EditApprovals permission.
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements DataIO.IPermission

    ''' <summary>
    ''' Returns False when every step completes; any exception is passed to
    ''' EkException.ThrowException. A groupId of -1, the default, means there is no group context,
    ''' and only the ordinary permission check runs.
    ''' </summary>
    Public Function UpdateBoardPropertiesv2_0(ByVal cFolder As Collection, Optional ByVal groupId As Long = -1) As Boolean
        Dim cm As DataIO.EkContentRW
        Dim cCurrentData As Collection
        Dim cChildFolder As Collection
        Dim cParentData As New Collection
        Dim cTemplate As New Collection
        Dim cNewTemplate As Collection
        Dim cXmlConfigLink As New Collection
        Dim cLib As Collection
        Dim sParentPath As String
        Dim sNewPath As String
        Dim nParentFolder As Long
        Dim iID As Long
        Dim i As Long
        Dim temp As Boolean
        Dim bNewSitemapInheritance As Boolean
        Dim bPrevSitemapInheritance As Boolean = False
        Dim cFSL As DataIO.EkLibraryRW = New DataIO.EkLibraryRW(m_RequestInfo)
        Dim inheritedFrom As Long
        Dim bXmlChanged As Boolean
        Dim blogData As New Collection
        Dim sBlogCategories As String = ""
        Dim bPrevousInheritance As Boolean = False
        Dim bNewInheritance As Boolean = False
        Dim parentMetadataInheritedFrom As Long = 0

        Try

            cm = New DataIO.EkContentRW(m_RequestInfo)
            ' The stored folder, read before anything is written. It supplies ParentID and
            ' FolderType, which the caller cannot override, and the old inheritance flags compared
            ' against the submitted ones below.
            cCurrentData = cm.GetFolderInfov2_0(cFolder("FolderID"), True, False, False)

            ' A group manager skips the check for the group's own board and its forums. Every other
            ' caller needs EditFolders, or else the role that matches the folder type.
            If groupId <> -1 Then
                Dim groupMemberStatus As EkEnumeration.GroupMemberStatus = cm.GetGroupMemberStatus(groupId, m_RequestInfo.UserId)
                ' groupBoardId stays 0 unless the caller is a Manager of the group, so a
                ' non-manager always falls through to the ordinary permission check.
                Dim groupBoardId As Long = If(groupMemberStatus = EkEnumeration.GroupMemberStatus.Manager, ObjectFactory.GetCommunityGroup(m_RequestInfo).GetCommunityGroupBoard(groupId), 0)
                ' The skip covers only the board itself or a folder whose ParentID is the board.
                ' Example: with board 50 and forum 51 under it, a manager editing 51 skips the
                ' check, but one editing a folder 52 under 51 does not.
                If groupBoardId < 1 OrElse (CLng(cFolder("FolderID")) <> groupBoardId AndAlso CLng(cCurrentData("ParentID")) <> groupBoardId) Then
                    'Restrict this to members with "manager" status
                    If (IsAllowed(cFolder("FolderID"), 0, "folder", "EditFolders", 0) = False AndAlso ((cCurrentData("FolderType") = EkEnumeration.FolderType.BoardForum AndAlso IsARoleMember(EkEnumeration.CmsRoleIds.CommerceAdmin, m_RequestInfo.CallerId, False) = False) OrElse _
                        (Not (cCurrentData("FolderType") = EkEnumeration.FolderType.BoardForum) AndAlso IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, cFolder("FolderID"), m_RequestInfo.CallerId, False) = False))) Then
                        Throw (New Exception(GetMessage("com: user does not have permission")))
                    End If
                End If
            Else 'original logic
                ' Access is refused only when EditFolders is missing and the type-specific role
                ' check also fails. Board forums need CommerceAdmin membership; every other folder
                ' type needs AdminFolderUsers for this folder.
                If (IsAllowed(cFolder("FolderID"), 0, "folder", "EditFolders", 0) = False AndAlso ((cCurrentData("FolderType") = EkEnumeration.FolderType.BoardForum AndAlso IsARoleMember(EkEnumeration.CmsRoleIds.CommerceAdmin, m_RequestInfo.CallerId, False) = False) OrElse _
                    (Not (cCurrentData("FolderType") = EkEnumeration.FolderType.BoardForum) AndAlso IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, cFolder("FolderID"), m_RequestInfo.CallerId, False) = False))) Then
                    Throw (New Exception(GetMessage("com: user does not have permission")))
                End If
            End If

            ' Only the root (FolderID 0) must name a template. A blank name on any other folder
            ' leaves temp True below, so the folder is marked as inheriting its template.
            If Trim(cFolder("TemplateFileName")) = "" And CLng(cFolder("FolderID")) = 0 Then
                Throw (New Exception(GetMessage("com: root folder must have template")))
            End If

            nParentFolder = cCurrentData("ParentID")
            sParentPath = cCurrentData("TemplateFileName")
            ' Only the first space-separated token of the stored template name takes part in the
            ' comparison at the template step.
            sParentPath = sParentPath.Split(CChar(" "))(0) 'metadata
            cTemplate.Add(sParentPath, "TemplateFileName", Nothing, Nothing)
            ' A non-numeric stored TemplateID becomes 0L, so cTemplate("TemplateID") is always a
            ' Long when it is reused as a fallback below.
            If EkFunctions.IsNumeric(cCurrentData("TemplateID")) Then
                cTemplate.Add(CLng(cCurrentData("TemplateID")), "TemplateID", Nothing, Nothing)
            Else
                cTemplate.Add(0L, "TemplateID", Nothing, Nothing)
            End If


            ''''''''''''''' check sitemap path inheritance
            iID = cCurrentData("InheritSitemapFrom")


            '''''''''''check if subfolder name already exists
            cChildFolder = cm.GetChildContentFolderByNamev2_0(nParentFolder, cFolder("FolderName"))
            ' A folder with the same name under the same parent is rejected unless it is this
            ' folder itself, so saving without renaming passes.
            If cChildFolder.Count <> 0 Then
                If cChildFolder("FolderID") <> CLng(cFolder("FolderID")) Then
                    Throw (New Exception("com: subfolder already exists"))
                End If
            End If

            ' For the root, the submitted flags are overwritten so it never inherits a sitemap
            ' path or metadata. Collection items cannot be replaced in place, hence each Remove
            ' followed by Add.
            If (cFolder("FolderID") = 0) Then
                'Top level folders cannot inherit from site map
                cFolder.Remove("SitemapPathInherit")
                cFolder.Add(False, "SitemapPathInherit", Nothing, Nothing)
                'Top level folders cannot inherit metadata
                cFolder.Remove("InheritMetadata")
                cFolder.Add(0, "InheritMetadata", Nothing, Nothing)
                cFolder.Remove("InheritMetadataFrom")
                cFolder.Add(0, "InheritMetadataFrom", Nothing, Nothing)
            End If
            ' The Remove calls are guarded because Collection.Remove throws on a missing key.
            If (EkFunctions.DoesKeyExist(cFolder, "FolderType")) Then
                cFolder.Remove("FolderType")
            End If
            If (EkFunctions.DoesKeyExist(cFolder, "ParentID")) Then
                cFolder.Remove("ParentID")
            End If
            ' FolderType and ParentID are taken from the stored row, so this update cannot move
            ' the folder or change its type.
            cFolder.Add(cCurrentData("FolderType"), "FolderType", Nothing, Nothing)
            cFolder.Add(cCurrentData("ParentID"), "ParentID", Nothing, Nothing)

            ''''''''''''''' check metadata inheritance
            cFolder.Remove("InheritMetadataFrom")
            ' InheritMetadataFrom was removed just above without a key check, so the caller must
            ' supply it. The metadata source is resolved here. If the folder newly inherits, it
            ' takes the parent's own source when the parent inherits, otherwise the parent itself.
            ' Example: parent 10 inheriting from 3 gives source 3; parent 10 not inheriting gives
            ' 10.
            If (cFolder("InheritMetadata") = 1 And cFolder("FolderID") <> 0) Then
                If cCurrentData("InheritMetadata") = 0 Then
                    ' cParentData starts as an empty New Collection, so a Count of 0 means the
                    ' parent has not been loaded yet.
                    If cParentData Is Nothing OrElse cParentData.Count = 0 Then
                        cParentData = cm.GetFolderInfov2_0(cCurrentData("ParentID"), True, False, False)
                    End If

                    If cParentData("InheritMetadata") Then
                        parentMetadataInheritedFrom = cParentData("InheritMetadataFrom")
                    Else
                        parentMetadataInheritedFrom = cParentData("FolderID")
                    End If
                    cFolder.Add(parentMetadataInheritedFrom, "InheritMetadataFrom", Nothing, Nothing)
                Else
                    parentMetadataInheritedFrom = cCurrentData("InheritMetadataFrom")
                    cFolder.Add(parentMetadataInheritedFrom, "InheritMetadataFrom", Nothing, Nothing)
                End If
            Else
                parentMetadataInheritedFrom = cFolder("FolderID")
                cFolder.Add(parentMetadataInheritedFrom, "InheritMetadataFrom", Nothing, Nothing)
            End If

            ' The folder row is written here, before the template, blog and inheritance steps. An
            ' exception in a later step does not undo this write within this method.
            cm.UpdateFolderPropertiesv2_0(cFolder)
            sNewPath = cFolder("TemplateFileName")
            cFolder.Remove("TemplateFileName")
            ' The full submitted template string was passed to the write above. From here on, only
            ' its first token is used for the comparison and the template lookup.
            cFolder.Add(sNewPath.ToString.Split(CChar(" "))(0), "TemplateFileName", Nothing, Nothing) 'metadata split for attached templates
            temp = True
            ' temp stays True, meaning the folder inherits its template, when the name is
            ' unchanged or blank. It becomes False only when a new non-blank name is linked.
            If (cTemplate("TemplateFileName") <> CStr(cFolder("TemplateFileName"))) Then
                If (CStr(cFolder("TemplateFileName")) <> "") Then
                    temp = False
                    cNewTemplate = cm.GetTemplateByNamev2_0(cFolder("TemplateFileName"), 0)

                    ' If the lookup returned nothing, a template is created from cFolder and its
                    ' new ID is used. If it returned data without a TemplateID, the folder's
                    ' previous TemplateID is reused.
                    If (EkFunctions.DoesKeyExist(cNewTemplate, "TemplateID") = False) Then
                        If (cNewTemplate.Count = 0) Then
                            Dim templateId As Long = 0
                            templateId = AddTemplatev2_0(cFolder)
                            cNewTemplate.Add(templateId, "TemplateID", Nothing, Nothing)
                        Else
                            cNewTemplate.Add(cTemplate("TemplateID"), "TemplateID", Nothing, Nothing)
                        End If
                    End If

                    cNewTemplate.Add(CLng(cFolder("FolderID")), "FolderID", Nothing, Nothing)

                    cm.LinkTemplateToFolderv2_0(cNewTemplate)
                End If
            End If
            ' Runs on every save, and is passed False only after a new template was linked above.
            cm.UpdateTemplateInheritance(cFolder("FolderID"), temp)

            ' Blog settings are applied whenever the "isblog" key is present, whatever its value.
            ' The blog keys read below (blog_visibility, postsvisible and others) have no key
            ' checks, so they must then be present.
            If EkFunctions.DoesKeyExist(cFolder, "isblog") Then
                ' FB 39766 blog visibility
                Dim visibility As EkEnumeration.BlogVisibility = 0
                Dim permRequest As New Collection
                blogData.Add(cFolder("blog_visibility"), "blog_visibility", Nothing, Nothing)
                ' Any positive blog_visibility restricts visibility to post authors; 0 or a
                ' negative value selects All.
                If cFolder("blog_visibility") > 0 Then
                    visibility = EkEnumeration.BlogVisibility.PostAuthors
                Else
                    visibility = EkEnumeration.BlogVisibility.All
                End If

                If cFolder("blogtitle") <> "" Then
                    blogData.Add(cFolder("blogtitle"), "blogtitle", Nothing, Nothing)
                Else
                    blogData.Add("", "blogtitle", Nothing, Nothing)
                End If
                blogData.Add(cFolder("postsvisible"), "postsvisible", Nothing, Nothing)
                blogData.Add(cFolder("enablecomments"), "enablecomments", Nothing, Nothing)
                blogData.Add(cFolder("moderatecomments"), "moderatecomments", Nothing, Nothing)
                blogData.Add(cFolder("requireauthentication"), "requireauthentication", Nothing, Nothing)

                If cFolder("notifyurl") <> "" Then
                    blogData.Add(cFolder("notifyurl"), "notifyurl", Nothing, Nothing)
                Else
                    blogData.Add("", "notifyurl", Nothing, Nothing)
                End If

                If cFolder("blogcategories") <> "" Then
                    If cFolder("blogcategories").ToString().EndsWith(";") Then
                        sBlogCategories = cFolder("blogcategories").ToString()
                        ' Only one trailing semicolon is dropped. Example: "news;tech;" becomes
                        ' "news;tech".
                        sBlogCategories = sBlogCategories.Remove(sBlogCategories.Length - 1, 1) 'don't need trailing ";"
                        blogData.Add(sBlogCategories, "blogcategories", Nothing, Nothing)
                    Else
                        blogData.Add(cFolder("blogcategories"), "blogcategories", Nothing, Nothing)
                    End If
                Else
                    blogData.Add("", "blogcategories", Nothing, Nothing)
                End If

                If EkFunctions.DoesKeyExist(cFolder, "blogroll") AndAlso (Not cFolder("blogroll") Is Nothing) Then
                    blogData.Add(cFolder("blogroll"), "blogroll", Nothing, Nothing)
                Else
                    blogData.Add(Nothing, "blogroll", Nothing, Nothing)
                End If

                ' Visual Basic Collection keys are case-insensitive, so "folderid" reads the same
                ' item as "FolderID".
                blogData.Add(cFolder("folderid"), "blogID", Nothing, Nothing)

                cm.UpdateBlog(blogData)

                permRequest.Add(cFolder("FolderID"), "ItemID", Nothing, Nothing)
                permRequest.Add("folder", "RequestType", Nothing, Nothing)
                permRequest.Add("true", "ByPass", Nothing, Nothing)
                ' Both branches first break permission inheritance for the folder; only the
                ' private setting differs, enabled for PostAuthors and disabled for All.
                If visibility = EkEnumeration.BlogVisibility.PostAuthors Then
                    pDisableItemInheritancev2_0(permRequest)
                    EnableItemPrivateSettingv2_0(permRequest, True)
                Else
                    pDisableItemInheritancev2_0(permRequest)
                    DisableItemPrivateSettingv2_0(permRequest, True)
                End If
                permRequest = Nothing
            End If


            ''''''''''''''' check metadata inheritance
            If (cCurrentData("FolderID") = 0) Then
                ' bPrevousInheritance is taken from the submitted cFolder (False for the root),
                ' and bNewInheritance from the stored row. Only their inequality is tested, so the
                ' walk below runs whenever the flag changed in either direction.
                bPrevousInheritance = False
            Else
                bPrevousInheritance = IIf(cFolder("InheritMetadata") = 1, True, False)
            End If
            If (cCurrentData("InheritMetadata") = 1) Then
                bNewInheritance = True
            End If

            If (bNewInheritance <> bPrevousInheritance) Then
                If cParentData Is Nothing OrElse cParentData.Count = 0 Then
                    cParentData = cm.GetFolderInfov2_0(cCurrentData("ParentID"), True, False, False)
                End If
            End If
            If (bNewInheritance <> bPrevousInheritance) Then
                ' Starts at level 1, so the walk leaves this folder's own row alone and pushes the
                ' source resolved earlier into each inheriting descendant.
                MetadataInheritanceRecursion(cFolder("FolderID"), parentMetadataInheritedFrom, 1)
            End If

            ''''''''''''''''' check sitemap path inheritance
            If (cCurrentData("FolderID") = 0) Then
                ' The root is treated as never inheriting its sitemap path; any other folder uses
                ' the submitted flag.
                bNewSitemapInheritance = False
            Else
                bNewSitemapInheritance = cFolder("SitemapPathInherit")
            End If
            If (cCurrentData("InheritSitemap") = 1) Then
                bPrevSitemapInheritance = True
            End If

            If (bPrevSitemapInheritance <> bNewSitemapInheritance) Then
                If cParentData Is Nothing OrElse cParentData.Count = 0 Then
                    cParentData = cm.GetFolderInfov2_0(cCurrentData("ParentID"), True, False, False)
                End If
            End If

            ' When a folder switches to inheriting, its source is the parent's source or the
            ' parent itself, and the parent's SitemapPath is pushed down. When it stops, the
            ' folder becomes its own source, its path is saved, and Nothing is passed as the path.
            ' When it inherits both before and after, no sitemap step runs.
            If (bPrevSitemapInheritance <> bNewSitemapInheritance) Then
                If (bNewSitemapInheritance = True) Then
                    If cParentData("InheritSitemap") Then
                        iID = cParentData("InheritSitemapFrom")
                    Else
                        iID = cParentData("FolderID")
                    End If
                    cm.SetItemSitemapInheritance(cFolder("FolderID"), 1, iID)
                    SitemapInheritanceRecursion(cFolder("FolderID"), iID, 1, cParentData("SitemapPath"))
                Else
                    iID = cFolder("FolderID") 'get sitemap
                    AddFolderSitemapPath(cFolder("FolderID"), cFolder("SitemapPath"))
                    cm.SetItemSitemapInheritance(cFolder("FolderID"), 0, iID)
                    SitemapInheritanceRecursion(cFolder("FolderID"), iID, 1, Nothing)
                End If
            ElseIf (Not bPrevSitemapInheritance And Not bNewSitemapInheritance) Then
                AddFolderSitemapPath(cFolder("FolderID"), cFolder("SitemapPath"))
                SitemapInheritanceRecursion(cFolder("FolderID"), iID, 1, cFolder("SitemapPath"))
            ElseIf (cCurrentData("FolderID") = 0) Then
                iID = cFolder("FolderID") 'get sitemap
                AddFolderSitemapPath(cFolder("FolderID"), cFolder("SitemapPath"))
                cm.SetItemSitemapInheritance(cFolder("FolderID"), 0, iID)
                SitemapInheritanceRecursion(cFolder("FolderID"), iID, 1, Nothing)
            End If

            ''''''''' check xml inheritance
            If (cCurrentData("FolderID") = 0) Then
                ' The root is always treated as not inheriting XML configuration, so this branch
                ' compares the stored flag with the requested one.
                bXmlChanged = False
            Else
                bXmlChanged = cFolder("XmlInherited")
            End If
            If (CBool(cCurrentData("XmlInherited")) <> bXmlChanged) Then
                ' The folder was inheriting and now stops. It gets its own configuration if the
                ' caller supplied one, and its descendants are re-pointed to this folder as their
                ' source.
                If (cCurrentData("XmlInherited")) Then
                    cm.DisableItemXmlInheritance(cCurrentData("FolderID"), "folder")
                    ' cFolder("XmlConfiguration") serves both as the truth test and as the
                    ' CollectionID, so a value of 0 links nothing.
                    If EkFunctions.DoesKeyExist(cFolder, "XmlConfiguration") AndAlso cFolder("XmlConfiguration") Then
                        cXmlConfigLink.Add(cCurrentData("FolderID"), "FolderID", Nothing, Nothing)
                        cXmlConfigLink.Add("", "ContentID", Nothing, Nothing)
                        cXmlConfigLink.Add(cFolder("XmlConfiguration"), "CollectionID", Nothing, Nothing)
                        cm.LinkXmlConfigToItem(cXmlConfigLink)
                    End If
                    XmlInheritanceRecursion(cCurrentData("FolderID"), cCurrentData("FolderID"), 1)
                Else
                    ' The folder now inherits. Its source is resolved like the metadata source,
                    ' any configuration of its own is unlinked, and the subtree is re-pointed to
                    ' the new source.
                    If (cParentData Is Nothing OrElse cParentData.Count = 0) Then
                        cParentData = cm.GetFolderInfov2_0(cCurrentData("ParentID"), True, False, False)
                    End If
                    If (cParentData("XmlInherited")) Then
                        inheritedFrom = cParentData("XmlInheritedFrom")
                    Else
                        inheritedFrom = cParentData("FolderID")
                    End If
                    cm.SetItemXmlInheritance(cCurrentData("FolderID"), "folder", inheritedFrom)
                    ' cCurrentData("XmlConfiguration") is itself a collection; a non-zero Count
                    ' converts to True.
                    If (cCurrentData("XmlConfiguration").Count) Then
                        cXmlConfigLink.Add(cCurrentData("FolderID"), "FolderID", Nothing, Nothing)
                        cXmlConfigLink.Add("", "ContentID", Nothing, Nothing)
                        cXmlConfigLink.Add(cCurrentData("XmlConfiguration")("CollectionID"), "CollectionID", Nothing, Nothing)
                        cm.DeleteXmlConfigToItemLink(cXmlConfigLink)
                    End If
                    XmlInheritanceRecursion(cCurrentData("FolderID"), inheritedFrom, 1)
                End If
            Else
                ' Inheritance is unchanged and the folder keeps its own configuration. The old
                ' link is deleted, and the supplied one, if any, is linked. The three keys are
                ' removed in between because Add throws on a key that already exists.
                If Not (cCurrentData("XmlInherited")) Then
                    If (cCurrentData("XmlConfiguration").Count) Then
                        cXmlConfigLink.Add(cCurrentData("FolderID"), "FolderID", Nothing, Nothing)
                        cXmlConfigLink.Add("", "ContentID", Nothing, Nothing)
                        cXmlConfigLink.Add(cCurrentData("XmlConfiguration")("CollectionID"), "CollectionID", Nothing, Nothing)
                        cm.DeleteXmlConfigToItemLink(cXmlConfigLink)
                        cXmlConfigLink.Remove("FolderID")
                        cXmlConfigLink.Remove("ContentID")
                        cXmlConfigLink.Remove("CollectionID")
                    End If
                    If EkFunctions.DoesKeyExist(cFolder, "XmlConfiguration") AndAlso cFolder("XmlConfiguration") Then
                        cXmlConfigLink.Add(cCurrentData("FolderID"), "FolderID", Nothing, Nothing)
                        cXmlConfigLink.Add("", "ContentID", Nothing, Nothing)
                        cXmlConfigLink.Add(cFolder("XmlConfiguration"), "CollectionID", Nothing, Nothing)
                        cm.LinkXmlConfigToItem(cXmlConfigLink)
                    End If
                End If
            End If

            'Assign Same Props For Library
            i = 1
            ' The library folder name is synced on every save, rename or not, and only for library
            ' records that exist (Count > 0).
            Do While i <= 2
                'For Both Library QuickLink And Assets
                cLib = cFSL.GetFileSysLibFolder(cFolder("FolderID"), i)
                If (cLib.Count) Then
                    cLib.Remove("CmsFolderName")
                    cLib.Add(cFolder("FolderName"), "CmsFolderName", Nothing, Nothing)
                    cFSL.updateFileSysLibFolder(cLib)
                End If
                cLib = Nothing
                i = i + 1
            Loop

            Return False
        Catch ex As Exception

            ' All failures pass through here, including the permission and duplicate-name
            ' exceptions raised above.
            EkException.ThrowException(ex)

        Finally
            cm = Nothing
            cChildFolder = Nothing
            cCurrentData = Nothing
            cTemplate = Nothing
            cNewTemplate = Nothing
            cXmlConfigLink = Nothing
            cParentData = Nothing
            blogData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Depth-first walk over child folders. It descends only into children whose InheritMetadata is
    ''' 1, so a folder with its own metadata cuts off its whole branch. Example: A (level 1) has
    ''' child B inheriting, B has child C not inheriting, C has child D inheriting: only B is
    ''' updated. inheritedFrom is never reassigned, so every level receives the same source.
    ''' </summary>
    Private Function MetadataInheritanceRecursion(ByVal folderID As Long, ByRef inheritedFrom As Long, ByVal level As Long) As Boolean
        Dim data As New Collection
        Dim child As New Collection
        Dim doInherit As New Collection
        Dim cDisable As New Collection
        Dim cEnable As New Collection
        Dim cm As DataIO.EkContentRW

        Try

            cm = New DataIO.EkContentRW(m_RequestInfo)

            ' Level 1 is the folder the caller started from; only its descendants get
            ' SetItemMetadataInheritance.
            If level <> 1 Then
                cm.SetItemMetadataInheritance(folderID, 1, inheritedFrom)
            End If

            ' Each child row exposes its ID under "ID", not "FolderID", and its flag under
            ' "InheritMetadata".
            data = CType(cm, DataIO.EkLibraryRW).GetAllChildContentFoldersv2_0(folderID, "FolderID")
            For Each child In data
                If child("InheritMetadata") = 1 Then
                    MetadataInheritanceRecursion(child("ID"), inheritedFrom, level + 1)
                End If
            Next

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            data = Nothing
            child = Nothing
            cm = Nothing
        End Try
    End Function

    Function UpdateFolderPreapproval(ByVal cFolder As Collection) As Boolean Implements IPermission.UpdateFolderPreapproval
        Try
            ' Access is refused only when the caller lacks EditApprovals on the folder and is also
            ' not in AdminFolderUsers for it. Otherwise the data layer's result is returned
            ' unchanged.
            If ((IsAllowed(cFolder("FolderID"), 0, "folder", "EditApprovals", 0) = False) AndAlso (IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, cFolder("FolderID"), m_RequestInfo.CallerId, False) = False)) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            Return New DataIO.EkContentRW(m_RequestInfo).UpdateFolderPreapproval(cFolder)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function

End Class
