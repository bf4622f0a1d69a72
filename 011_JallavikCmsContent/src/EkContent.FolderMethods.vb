' Creates a new content folder under a given parent from a keyed Collection of settings. The
' method checks permissions and the folder name, then works out each inheritable setting (XML,
' sitemap, metadata, taxonomy, flags, alias) from the caller's values and the parent's stored
' info. It puts everything into a fresh keyed Collection, and the EkContentRW data layer inserts
' that as the folder and returns the new FolderID. That FolderID is written back into the caller's
' collection and is the key for every later step: template linking, XML configuration, blog, board
' or forum records, subscriptions, custom-field assignment, sitemap paths and file-system library
' folders. Those steps must run after the insert, and a file-system failure deletes the folder
' again.
Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission
    ''' <summary>
    ''' FolderObj is changed in place: TemplateType and TemplateSubType may be added, and
    ''' TemplateFileName and FolderID may be replaced. ParentID, FolderName, XmlInherited,
    ''' StyleSheet and PublishPdfActive are read without a presence check, so each must be present;
    ''' a missing key in a VB Collection throws. Blogs also require blogcategories. Boards require
    ''' CommentModerate, CommentRequire and DiscussionBoardCategories. Forums require
    ''' CommentModerate, LockForum, SortOrder and CategoryID. The file-system step requires
    ''' AbsImageDirectory and AbsFileDirectory.
    ''' </summary>
    Public Function AddContentFolderv2_0(ByRef FolderObj As Collection) As Boolean
        Dim returnValue As Boolean
        Dim RetVal As Long
        ' Holds the arguments for creating the library folders on disk, filled only in the
        ' file-system step near the end.
        Dim ColVals As New Collection
        ' Reused four times: the sibling-name lookup result, then the parent's folder info, then
        ' the insert record that receives the new FolderID, and finally the lookup used to delete
        ' the folder again.
        Dim TInfo As New Collection
        Dim ContentData As New Collection
        Dim TIn As New Collection
        Dim cdw As Jallavik.Cms.DataIO.EkContentRW
        ' Starts with the template "type" and later gets TemplateFileName and SubType before
        ' AddTemplatev2_0. It is then replaced by the stored template record that is linked to the
        ' folder.
        Dim dtColl1 As New Collection
        Dim baselib As Jallavik.Cms.Library.EkLibrary
        Dim foldername As String
        Dim subfolder As String
        Dim PInheritFrom As Long
        Dim pXmlInheritFrom As Long
        Dim psitemapInherit As Long
        Dim psitemapInheritFrom As Long
        Dim inheritedXml As Boolean
        Dim metaInherit As Long
        Dim metaInheritFrom As Long
        Dim suffix As String
        Dim strfolder As String

        Dim ilc As Long
        Dim ilci As Long
        Dim validFS As Boolean = False
        Dim FolderDir As String = ""
        Dim bIsBlog As Boolean = False
        Dim bIsDiscussionBoard As Boolean = False
        Dim iscatalog As Boolean = False
        Dim bIsSearchable As Boolean = True
        Dim bIsDiscussionForum As Boolean = False
        Dim taxonomyInherit As Long
        Dim taxonomyInheritFrom As Long
        ' Kept as a plain Object and passed unchanged into the insert record, taken either from
        ' the parent's info or from the caller.
        Dim taxonomyList As Object
        Dim taxonomyRequiredOnContent As Boolean
        Dim flagInherit As Boolean
        Dim flagInheritFrom As Long
        Dim flagList As String
        ' Written into the insert record as the InheritTaxonomy value, so it tracks taxonomy
        ' inheritance rather than anything about images.
        Dim bHasImageFolder As Boolean
        Dim currentImgDirectory As String
        Dim defaultFlagId As Long
        Dim aliasInherit As Boolean
        Dim aliasInheritFrom As Long

        Dim TemplateSuffix As String = ""

        Dim folder As New FolderData

        Dim parentFolderType As Long = 0
        Dim strFolderType As String
        Dim folderType As Short
        ' Holds the grandparent's id when the parent's name alone does not settle the template
        ' type.
        Dim inheritFromId As Long = 0

        Try

            ' find out if this is below a discrete area
            Dim parentFolder As Long = CType(FolderObj.Item("ParentID"), Long)

            ' Used later to decide whether the catalog permission rule applies instead of the
            ' folder AddFolders rule.
            Dim pFType As Jallavik.Cms.Common.EkEnumeration.FolderType = GetFolderType(parentFolder)

            ' Only the parent's name matters here; its suffix selects the template type.
            strFolderType = ReadFolder(parentFolder).Name

            ' A parent name ending in "_g" or "_u" marks a community group or member area. When
            ' the parent has neither, its own parent is checked, so only two levels are looked
            ' at.
            If strFolderType.EndsWith("_g") Then
                folderType = EkEnumeration.TemplateType.Group
            ElseIf strFolderType.EndsWith("_u") Then
                folderType = EkEnumeration.TemplateType.User
            Else
                inheritFromId = GetParentIdByFolderId(parentFolder)
                strFolderType = ReadFolder(inheritFromId).Name

                If strFolderType.EndsWith("_g") Then
                    folderType = EkEnumeration.TemplateType.Group
                ElseIf strFolderType.EndsWith("_u") Then
                    folderType = EkEnumeration.TemplateType.User
                Else
                    folderType = EkEnumeration.TemplateType.Default
                End If
            End If

            ' A TemplateType supplied by the caller is kept, and the template lookup further down
            ' uses it. The "type" entry in dtColl1 always uses the derived value.
            If EkFunctions.DoesKeyExist(FolderObj, "TemplateType") = False Then

                FolderObj.Add(folderType, "TemplateType")

            End If

            dtColl1.Add(folderType, "type")

            ' Admin rights are checked against item 0, so they are not tied to the parent folder.
            Dim IsUserAdmin As Boolean = IsAllowed(m_RequestInfo.UserId, 0, "users", "IsAdmin", 0)

            If (EkFunctions.DoesKeyExist(FolderObj, "IsCatalog") = True) Then
                iscatalog = CType(FolderObj.Item("IsCatalog"), Boolean)
            End If

            If (pFType = Jallavik.Cms.Common.EkEnumeration.FolderType.Catalog Or iscatalog = True) Then

                ' Catalog folders, including a new catalog under a normal parent, need
                ' membership in CommerceAdmin or admin rights instead of the parent's AddFolders
                ' permission.
                If Not (IsARoleMember(EkEnumeration.CmsRoleIds.CommerceAdmin, m_RequestInfo.UserId, False) Or IsUserAdmin) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            Else
                ' Every non-catalog folder needs AddFolders permission on the parent itself.
                If Not IsAllowed(parentFolder, 0, "folder", "AddFolders", 0) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If

            End If

            ' Forum names are kept as given. Every other folder has apostrophes turned into
            ' underscores, so "Bob's" becomes "Bob_s".
            If EkFunctions.DoesKeyExist(FolderObj, "IsDiscussionForum") = True Then
                bIsDiscussionForum = CType(FolderObj.Item("IsDiscussionForum"), Boolean)
                If bIsDiscussionForum Then
                    FolderName = CType(FolderObj.Item("FolderName"), String)
                Else
                    'RemoveSpecialCharacters
                    FolderName = FolderObj.Item("FolderName").ToString.Replace("'", "_")
                End If
            Else
                'RemoveSpecialCharacters
                FolderName = FolderObj.Item("FolderName").ToString.Replace("'", "_")
            End If

            ' Check if the foldername is missing
            If String.IsNullOrEmpty(FolderName) Then
                ' The empty check runs after the substitution, so a null or empty name from either
                ' branch is rejected here.
                Throw New Exception(GetMessage("folderdata object folder name required"))
            End If

            ' Lets check if the foldername is one of the reserved core names
            If Not ValidateFolderName(FolderName) Then
                Throw New Exception(GetMessage("com: reserved folder name"))
            End If

            cdw = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            ' The sibling check uses the substituted name, so "Bob's" is reported as a duplicate
            ' when a sibling "Bob_s" already exists.
            TInfo = cdw.GetChildContentFolderByNamev2_0(CType(FolderObj.Item("ParentID"), Long), FolderName)

            If TInfo.Count <> 0 Then
                Throw New Exception(GetMessage("com: subfolder already exists"))
            End If

            ' The parent's info supplies the source folder for every setting the new folder
            ' inherits.
            TInfo = cdw.GetFolderInfov2_0(CType(FolderObj.Item("ParentID"), Long), True, True, False)
            ' Points to the folder the parent itself inherits from, or to the parent when it does
            ' not inherit. For example, parent 20 inheriting from 10 gives 10, and a
            ' non-inheriting parent 20 gives 20.
            If CType(TInfo.Item("Inherited"), Boolean) Then
                PInheritFrom = CType(TInfo.Item("InheritedFrom"), Long)
            Else
                PInheritFrom = CType(FolderObj.Item("ParentID"), Long)
            End If

            ' When the caller turns XML inheritance off, the source is stored as 0.
            If CType(FolderObj.Item("XmlInherited"), Boolean) Then
                If CType(TInfo.Item("XmlInherited"), Boolean) Then
                    pXmlInheritFrom = CType(TInfo.Item("XmlInheritedFrom"), Long)
                Else
                    pXmlInheritFrom = CType(FolderObj.Item("ParentID"), Long)
                End If
            Else
                pXmlInheritFrom = 0
            End If

            ' Unlike the other settings, a missing SitemapPathInherit key still means inherit (1),
            ' but with source 0 rather than a parent-derived id.
            If (EkFunctions.DoesKeyExist(FolderObj, "SitemapPathInherit") = True) Then
                If CType(FolderObj.Item("SitemapPathInherit"), Boolean) Then
                    psitemapInherit = 1
                    If TInfo.Item("InheritSitemap") = 1 Then
                        psitemapInheritFrom = CType(TInfo.Item("InheritSitemapFrom"), Long)
                    Else
                        psitemapInheritFrom = CType(FolderObj.Item("ParentID"), Long)
                    End If

                Else
                    psitemapInherit = 0
                    psitemapInheritFrom = 0
                End If
            Else
                psitemapInherit = 1
                psitemapInheritFrom = 0
            End If

            ' get the meta inheritance and Taxonomy data
            If (EkFunctions.DoesKeyExist(FolderObj, "InheritMetadata") = True) Then                'meta - S
                ' Only a value equal to 1 turns metadata inheritance on; any other value stores 0
                ' for both the flag and the source.
                If (FolderObj.Item("InheritMetadata") = 1) Then
                    metaInherit = 1
                    If (TInfo.Item("InheritMetadata") = 1) Then
                        metaInheritFrom = CType(TInfo.Item("InheritMetadataFrom"), Long)
                    Else
                        metaInheritFrom = CType(FolderObj.Item("ParentID"), Long)
                    End If
                Else
                    metaInherit = 0
                    metaInheritFrom = 0
                End If
            Else
                ' With no caller preference the folder inherits, and the source is copied straight
                ' from the parent's InheritMetadataFrom.
                metaInherit = 1
                metaInheritFrom = CType(TInfo.Item("InheritMetadataFrom"), Long)
            End If


            '//Taxonomy - Start

            If (EkFunctions.DoesKeyExist(FolderObj, "InheritTaxonomy") = True) Then

                ' Convert.ToBoolean accepts Boolean, numeric or "True"/"False" text, so several
                ' caller formats work.
                If Convert.ToBoolean(FolderObj.Item("InheritTaxonomy")) Then
                    'foldertaxonomy -  will be binded to the parent folder id
                    bHasImageFolder = True
                    If (TInfo.Item("InheritTaxonomy") = 1) Then

                        taxonomyInheritFrom = CType(TInfo.Item("InheritTaxonomyFrom"), Long)
                    Else

                        taxonomyInheritFrom = CType(FolderObj.Item("ParentID"), Long)
                    End If

                    ' An inheriting folder copies the parent's taxonomy list rather than any list
                    ' the caller supplied.
                    taxonomyList = CType(TInfo.Item("TaxonomyList"), Object)
                Else

                    taxonomyList = CType(FolderObj.Item("TaxonomyList"), Object)
                    bHasImageFolder = False
                    taxonomyInheritFrom = 0

                End If

                ' CategoryRequired is read only when InheritTaxonomy is given; otherwise it stays
                ' False.
                taxonomyRequiredOnContent = CType(FolderObj.Item("CategoryRequired"), Boolean)
            Else
                ' With no caller preference, taxonomy inheritance is on and both the source and
                ' the list come from the parent.
                bHasImageFolder = True
                taxonomyInheritFrom = CType(TInfo.Item("InheritTaxonomyFrom"), Long)
                taxonomyList = CType(TInfo.Item("TaxonomyList"), Object)
            End If


            '//Taxonomy - End

            flagInherit = False
            ' These defaults ensure that the four flag keys are always present in the insert
            ' record.
            flagInheritFrom = 0
            flagList = String.Empty
            defaultFlagId = 0

            If (EkFunctions.DoesKeyExist(FolderObj, "InheritFlag") = True) Then
                If CType(FolderObj.Item("InheritFlag"), Boolean) Then
                    flagInherit = True
                    If CType(TInfo.Item("InheritFlag"), Boolean) Then

                        flagInheritFrom = CType(TInfo.Item("InheritFlagFrom"), Long)
                    Else

                        flagInheritFrom = CType(FolderObj.Item("ParentID"), Long)
                    End If
                Else
                    ' FlagList must be supplied whenever the caller turns flag inheritance off.
                    flagList = CType(FolderObj.Item("FlagList"), String)
                    flagInherit = False
                    flagInheritFrom = 0
                End If

                If (EkFunctions.DoesKeyExist(FolderObj, "DefaultFlagId") = True) Then
                    defaultFlagId = CType(FolderObj.Item("DefaultFlagId"), Long)
                End If
            Else
                ' With no caller preference, the flag is stored as not inherited, yet the parent's
                ' list, source and default flag are copied. Each copy is guarded because the
                ' parent's info may lack those keys.
                flagInherit = False

                If (EkFunctions.DoesKeyExist(TInfo, "FlagList") = True) Then
                    flagList = CType(TInfo.Item("FlagList"), String)
                End If

                If (EkFunctions.DoesKeyExist(TInfo, "InheritFlagFrom") = True) Then
                    flagInheritFrom = CType(TInfo.Item("InheritFlagFrom"), Long)
                End If

                If (EkFunctions.DoesKeyExist(TInfo, "DefaultFlagId") = True) Then
                    defaultFlagId = CType(TInfo.Item("DefaultFlagId"), Long)
                End If
            End If


            'alias type  
            If (EkFunctions.DoesKeyExist(FolderObj, "InheritAlias") = True) Then
                ' Alias inheritance follows the same parent-or-parent's-source rule as the other
                ' settings.
                If Convert.ToBoolean(FolderObj.Item("InheritAlias")) Then
                    aliasInherit = True
                    If Convert.ToBoolean(TInfo.Item("InheritAlias")) Then
                        aliasInheritFrom = CType(TInfo.Item("InheritAliasFrom"), Long)
                    Else
                        aliasInheritFrom = CType(FolderObj.Item("ParentID"), Long)
                    End If


                Else
                    aliasInherit = False
                    aliasInheritFrom = 0
                End If

            Else
                ' A missing InheritAlias key means inherit, with the source taken from the
                ' parent's InheritAliasFrom.
                aliasInherit = True
                aliasInheritFrom = CType(TInfo.Item("InheritAliasFrom"), Long)
            End If

            ' All parent values now sit in locals, so TInfo is rebuilt as the record passed to the
            ' folder insert.
            TInfo = Nothing

            TInfo = New Collection


            ' Stays 0 except for blog, forum and calendar folders. It is used only as the template
            ' subtype when the caller gives none.
            Dim intFolderTypeId As Integer

            ' Only the first of these keys that is present is examined. If that key is False, no
            ' FolderType entry is added and the later keys are never checked.
            If (EkFunctions.DoesKeyExist(FolderObj, "IsBlog") = True) Then
                bIsBlog = CType(FolderObj.Item("IsBlog"), Boolean)
                If bIsBlog Then
                    TInfo.Add("blog", "FolderType")
                    intFolderTypeId = 3
                End If

                'discussion board
            ElseIf (EkFunctions.DoesKeyExist(FolderObj, "IsDiscussionBoard") = True) Then
                bIsDiscussionBoard = CType(FolderObj.Item("IsDiscussionBoard"), Boolean)
                If bIsDiscussionBoard Then
                    TInfo.Add("discussionboard", "FolderType")
                End If
            ElseIf (EkFunctions.DoesKeyExist(FolderObj, "IsDiscussionForum") = True) Then
                bIsDiscussionForum = CType(FolderObj.Item("IsDiscussionForum"), Boolean)
                If bIsDiscussionForum Then
                    TInfo.Add("discussionforum", "FolderType")
                    intFolderTypeId = 7
                End If

            ElseIf (EkFunctions.DoesKeyExist(FolderObj, "IsCommunityFolder") = True) Then
                Dim bIsCommunityFolder As Boolean
                bIsCommunityFolder = CType(FolderObj.Item("IsCommunityFolder"), Boolean)
                If bIsCommunityFolder Then
                    TInfo.Add("communityfolder", "FolderType")
                End If

            ElseIf (EkFunctions.DoesKeyExist(FolderObj, "IsCatalog") = True) Then
                iscatalog = CType(FolderObj.Item("IsCatalog"), Boolean)
                If iscatalog Then
                    TInfo.Add("catalog", "FolderType")
                End If

            ElseIf (EkFunctions.DoesKeyExist(FolderObj, "IsCalendar") = True) Then
                Dim bIsCalendarFolder As Boolean
                bIsCalendarFolder = CType(FolderObj.Item("IsCalendar"), Boolean)
                If bIsCalendarFolder Then
                    TInfo.Add("calendarfolder", "FolderType")
                    intFolderTypeId = 6
                End If

            Else
                ' Reached only when none of the type keys exists at all.
                TInfo.Add("folder", "FolderType")
            End If

            ' IsHidden defaults to False when the caller leaves it out.
            If (EkFunctions.DoesKeyExist(FolderObj, "IsHidden") = True) Then
                TInfo.Add(CType(FolderObj.Item("IsHidden"), Boolean), "IsHidden")
            Else
                TInfo.Add(False, "IsHidden")
            End If

            TInfo.Add(FolderName, "FolderName")

            If (EkFunctions.DoesKeyExist(FolderObj, "FolderDescription") = True) Then
                TInfo.Add(CType(FolderObj.Item("FolderDescription"), String), "FolderDescription")
            Else
                TInfo.Add("", "FolderDescription")
            End If

            ' StyleSheet and ParentID are copied unconditionally, so both must be present.
            TInfo.Add(CType(FolderObj.Item("StyleSheet"), String), "StyleSheet")
            TInfo.Add(CType(FolderObj.Item("ParentID"), Long), "ParentID")
            TInfo.Add(PInheritFrom, "InheritedFrom")

            ' A Boolean True becomes -1 when converted to Long and is stored as 1, while False
            ' stays 0.
            If CType(FolderObj.Item("XmlInherited"), Long) = -1 Then
                TInfo.Add(1, "XmlInherited")
            Else
                TInfo.Add(CType(FolderObj.Item("XmlInherited"), Long), "XmlInherited")
            End If
            TInfo.Add(pXmlInheritFrom, "XmlInheritedFrom")

            ' The sitemap values worked out above are stored as 1/0 flags with a source id.
            TInfo.Add(psitemapInherit, "SitemapPathInherit")
            TInfo.Add(psitemapInheritFrom, "SitemapPathInheritFrom")
            TInfo.Add(FolderObj.Item("PublishPdfActive"), "PublishPdfActive")
            If EkFunctions.DoesKeyExist(FolderObj, "PublishHtmlActive") Then
                TInfo.Add(FolderObj.Item("PublishHtmlActive"), "PublishHtmlActive")
            End If

            ' get the sub domain values
            If (EkFunctions.DoesKeyExist(FolderObj, "IsDomainFolder") = True) Then
                ' The staging and production domains are stored only for domain folders, while
                ' IsDomainFolder itself is stored whenever the key is given.
                If (CType(FolderObj.Item("IsDomainFolder"), Boolean) = True) Then

                    TInfo.Add(FolderObj.Item("DomainStaging"), "DomainStaging")
                    TInfo.Add(FolderObj.Item("DomainProduction"), "DomainProduction")
                End If
                TInfo.Add(FolderObj.Item("IsDomainFolder"), "IsDomainFolder")
            End If
            TInfo.Add(metaInherit, "InheritMetadata")
            TInfo.Add(metaInheritFrom, "InheritMetadataFrom")

            'Taxonomy  Begin.
            TInfo.Add(bHasImageFolder, "InheritTaxonomy")
            ' The taxonomy source and list come from the parent when inheriting, or from the
            ' caller otherwise.
            TInfo.Add(taxonomyInheritFrom, "InheritTaxonomyFrom")
            TInfo.Add(taxonomyRequiredOnContent, "CategoryRequired")
            TInfo.Add(taxonomyList, "TaxonomyList")
            'Taxonomy  End.
            TInfo.Add(flagInherit, "InheritFlag")
            ' The flag values go in whether they came from the caller or from the parent.
            TInfo.Add(flagInheritFrom, "InheritFlagFrom")
            TInfo.Add(flagList, "FlagList")
            TInfo.Add(defaultFlagId, "DefaultFlagId")

            'alias type
            TInfo.Add(aliasInherit, "InheritAlias")
            ' The alias source is 0 when inheritance is off.
            TInfo.Add(aliasInheritFrom, "InheritAliasFrom")
            '' alias required
            If EkFunctions.DoesKeyExist(FolderObj, "AliasRequired") Then
                ' The optional settings below are copied only when present, unchanged and without
                ' validation.
                TInfo.Add(FolderObj.Item("AliasRequired"), "AliasRequired")
            End If
            'ContentSearchable
            If EkFunctions.DoesKeyExist(FolderObj, "IsContentSearchableInheritedFrom") Then
                TInfo.Add(FolderObj.Item("IsContentSearchableInheritedFrom"), "IsContentSearchableInheritedFrom")
            End If
            If EkFunctions.DoesKeyExist(FolderObj, "IsContentSearchableInherited") Then
                TInfo.Add(FolderObj.Item("IsContentSearchableInherited"), "IsContentSearchableInherited")
            End If
            ' Collection keys are not case-sensitive, so this key matches "IsContentSearchable" as
            ' well.
            If EkFunctions.DoesKeyExist(FolderObj, "IscontentSearchable") Then
                TInfo.Add(FolderObj.Item("IscontentSearchable"), "IscontentSearchable")
            End If
            If EkFunctions.DoesKeyExist(FolderObj, "DisplaySettings") Then
                TInfo.Add(FolderObj.Item("DisplaySettings"), "DisplaySettings")
            End If
            If EkFunctions.DoesKeyExist(FolderObj, "IsDisplaySettingsInherited") Then
                TInfo.Add(FolderObj.Item("IsDisplaySettingsInherited"), "IsDisplaySettingsInherited")
            End If
            If EkFunctions.DoesKeyExist(FolderObj, "DisplaySettingsInheritedFrom") Then
                TInfo.Add(FolderObj.Item("DisplaySettingsInheritedFrom"), "DisplaySettingsInheritedFrom")
            End If
            If EkFunctions.DoesKeyExist(FolderObj, "SitemapPath") Then
                TInfo.Add(FolderObj.Item("SitemapPath"), "SitemapPath")
            End If
            'Template add.
            If EkFunctions.DoesKeyExist(FolderObj, "TemplateFileName") Then
                ' Kept with any "(...)" suffix here; it is cleaned only in the caller's collection
                ' below.
                TInfo.Add(FolderObj.Item("TemplateFileName"), "TemplateFileName")
            End If
            If EkFunctions.DoesKeyExist(FolderObj, "XmlConfiguration") Then
                TInfo.Add(FolderObj.Item("XmlConfiguration"), "XmlConfiguration")
            End If

            ' The insert is expected to add the new folder's id to TInfo under "FolderID".
            cdw.AddContentFolderv2_0(TInfo)

            ' A missing or zero FolderID means the insert failed, and the steps after it cannot
            ' run without an id.
            If Not EkFunctions.DoesKeyExist(TInfo, "FolderID") OrElse (EkFunctions.DoesKeyExist(TInfo, "FolderID") AndAlso TInfo.Item("FolderID") = 0) Then
                Throw New Exception(GetMessage("com: while adding folder"))
            End If

            ' Collection items cannot be replaced in place, so any old FolderID is removed before
            ' the new one is added for the caller.
            If EkFunctions.DoesKeyExist(FolderObj, "FolderID") Then
                FolderObj.Remove("FolderID")
            End If

            FolderObj.Add(TInfo.Item("FolderID"), "FolderID")

            ' Stays True, so the folder inherits its template, unless an explicit template file is
            ' linked below.
            Dim do_inherit_template As Boolean = True
            Dim tempName As String


            ' A missing or blank template name leaves the folder inheriting its template.
            If Not EkFunctions.DoesKeyExist(TInfo, "TemplateFileName") OrElse CType(TInfo.Item("TemplateFileName"), String) = "" Then
                'cannot update the template info on the folder level.
            Else

                'template file name is combined with filename and block level
                do_inherit_template = False
                tempName = CType(TInfo.Item("TemplateFileName"), String)
                ' Keeps the text before the first "(" and trims spaces, so "page.aspx (Main)"
                ' becomes "page.aspx".
                tempName = CType(tempName.Split("(")(0), String)
                tempName = CType(tempName.Trim(" "), String)
                ' The caller's collection receives the cleaned name, which is used both to
                ' register and to look up the template.
                FolderObj.Remove("TemplateFileName")
                FolderObj.Add(tempName, "TemplateFileName")
                dtColl1.Add(CType(FolderObj.Item("TemplateFileName"), String), "TemplateFileName")

                ' With no subtype from the caller, the folder-kind value is used, for example 3
                ' for a blog and 0 for a plain folder.
                If Not EkFunctions.DoesKeyExist(FolderObj, "TemplateSubType") Then
                    FolderObj.Add(intFolderTypeId, "TemplateSubType")
                    dtColl1.Add(intFolderTypeId, "SubType")
                Else
                    dtColl1.Add(FolderObj.Item("TemplateSubType"), "SubType")
                End If

                ' Registers the template before reading it back, and dtColl1 is then replaced by
                ' the stored record.
                AddTemplatev2_0(dtColl1)
                dtColl1 = Nothing
                dtColl1 = New Collection
                If EkFunctions.DoesKeyExist(FolderObj, "TemplateSubType") AndAlso EkFunctions.DoesKeyExist(FolderObj, "TemplateType") Then
                    ' Reads the template just registered by name, type and subtype, so its stored
                    ' record can be linked to the folder.
                    dtColl1 = cdw.GetTemplateByNamev2_01(CType(FolderObj.Item("TemplateFileName"), String), CType(FolderObj.Item("TemplateType"), Short), CType(FolderObj.Item("TemplateSubType"), Short))
                Else
                    dtColl1 = cdw.GetTemplateByNamev2_0(CType(FolderObj.Item("TemplateFileName"), String), 0)
                End If

                ' An empty result means the template could not be found after adding it, and the
                ' method stops with an error.
                If dtColl1.Count = 0 Then
                    Throw New Exception(GetMessage("com: template cannot be added"))
                End If

                ' The stored template record needs the folder id added before it can be linked.
                dtColl1.Add(TInfo.Item("FolderID"), "FolderID")
                cdw.LinkTemplateToFolderv2_0(dtColl1)
            End If

            ' Runs for every folder; inheritance is turned off only when an explicit template was
            ' linked above.
            cdw.UpdateTemplateInheritance(CType(TInfo.Item("FolderID"), Long), do_inherit_template)


            ' XML configurations are applied only when the folder does not inherit XML and a
            ' non-Nothing configuration was supplied.
            If (Not CType(TInfo.Item("XmlInherited"), Boolean) AndAlso EkFunctions.DoesKeyExist(TInfo, "XmlConfiguration") AndAlso Not IsNothing(TInfo.Item("XmlConfiguration"))) Then
                Dim config As Collection = New Collection()
                ' An array of XmlConfigData gives its ids, skipping Nothing entries; any other
                ' value is read as comma-separated ids.
                If (TypeOf TInfo.Item("XmlConfiguration") Is XmlConfigData()) Then
                    For Each conf As XmlConfigData In TInfo.Item("XmlConfiguration")
                        If Not (IsNothing(conf)) Then
                            config.Add(conf.Id)
                        End If
                    Next
                Else
                    ' For example, "5,8" gives the entries "5" and "8".
                    Dim strConfig = TInfo.Item("XmlConfiguration").ToString.Split(",")
                    For Each conf_id In strConfig
                        config.Add(conf_id)
                    Next
                End If
                ' The first id is passed on its own along with the whole list; for "5,8" that is 5
                ' and {"5","8"}. Collections are 1-based, so an empty list throws here.
                UpdateFolderXmlList(CType(TInfo.Item("FolderID"), Long), CType(config.Item(1), Long), config)
            End If

            ' The blog record shares the folder's id and is built only for folders flagged as
            ' blogs.
            If bIsBlog Then
                Dim visibility As Jallavik.Cms.Common.EkEnumeration.BlogVisibility = Jallavik.Cms.Common.EkEnumeration.BlogVisibility.Public
                TIn = New Collection
                ' A missing or empty title is stored as an empty string.
                If (EkFunctions.DoesKeyExist(FolderObj, "BlogTitle") AndAlso FolderObj.Item("BlogTitle") <> "") Then
                    TIn.Add(FolderObj.Item("BlogTitle"), "BlogTitle")
                Else
                    TIn.Add("", "BlogTitle")
                End If

                ' The visibility text is stored as given and also converted to the enum, so it
                ' must hold an integer. A missing or empty value stores "0" and means Public.
                If (EkFunctions.DoesKeyExist(FolderObj, "BlogVisible") AndAlso FolderObj.Item("BlogVisible") <> "") Then
                    TIn.Add(FolderObj.Item("BlogVisible"), "BlogVisible")
                    visibility = CType(Convert.ToInt32(FolderObj.Item("BlogVisible")), Jallavik.Cms.Common.EkEnumeration.BlogVisibility)
                Else
                    TIn.Add("0", "BlogVisible")
                    visibility = Jallavik.Cms.Common.EkEnumeration.BlogVisibility.Public
                End If
                ' Any non-empty value, even "0" or "false", is stored as "1"; only a missing or
                ' empty value gives "0".
                If (EkFunctions.DoesKeyExist(FolderObj, "CommentEnable") AndAlso FolderObj.Item("CommentEnable") <> "") Then
                    TIn.Add("1", "CommentEnable")
                Else
                    TIn.Add("0", "CommentEnable")
                End If
                If (EkFunctions.DoesKeyExist(FolderObj, "CommentModerate") AndAlso FolderObj.Item("CommentModerate") <> "") Then
                    TIn.Add("1", "CommentModerate")
                Else
                    TIn.Add("0", "CommentModerate")
                End If
                If (EkFunctions.DoesKeyExist(FolderObj, "CommentRequire") AndAlso FolderObj.Item("CommentRequire") <> "") Then
                    TIn.Add("1", "CommentRequire")
                Else
                    TIn.Add("0", "CommentRequire")
                End If
                TIn.Add(TInfo.Item("FolderID"), "ID")
                ' One trailing ";" is removed, so "News;Tech;" is stored as "News;Tech".
                If FolderObj.Item("blogcategories") <> "" Then
                    If FolderObj.Item("blogcategories").ToString.EndsWith(";") Then
                        suffix = FolderObj.Item("blogcategories").ToString
                        suffix = suffix.Remove(suffix.Length - 1, 1)
                        TIn.Add(suffix, "blogcategories")
                    Else
                        TIn.Add(FolderObj.Item("blogcategories"), "blogcategories")
                    End If
                Else
                    TIn.Add("", "blogcategories")
                End If
                ' A blogroll that is missing or Nothing is stored as Nothing.
                If (EkFunctions.DoesKeyExist(FolderObj, "blogroll") AndAlso Not (FolderObj.Item("blogroll") Is Nothing)) Then
                    TIn.Add(FolderObj.Item("blogroll"), "blogroll")
                Else
                    TIn.Add(Nothing, "blogroll")
                End If
                cdw.AddBlog(TIn)
                ' For a private blog, permission inheritance is broken before the private setting
                ' is enabled on the new folder.
                If (visibility = Jallavik.Cms.Common.EkEnumeration.BlogVisibility.Private) Then
                    Dim privateBlogParam As Collection = New Collection()
                    privateBlogParam.Add(TInfo.Item("FolderID"), "ItemID")
                    privateBlogParam.Add("folder", "RequestType")
                    DisableItemInheritancev2_0(privateBlogParam)
                    EnableItemPrivateSettingv2_0(privateBlogParam)
                End If
                TIn = Nothing

            ElseIf bIsDiscussionBoard Then


                'discussion board
                Dim discussionBoard As New Jallavik.Cms.DiscussionBoard()
                ' The board has the folder's id. CommentModerate and CommentRequire are read
                ' without a presence check, unlike in the blog branch.
                discussionBoard.Id = CType(TInfo.Item("FolderID"), Long)
                discussionBoard.ModerateComments = CType(FolderObj.Item("CommentModerate"), Boolean)
                discussionBoard.RequireAuthentication = CType(FolderObj.Item("CommentRequire"), Boolean)

                If (EkFunctions.DoesKeyExist(FolderObj, "Terms")) Then
                    discussionBoard.TermsAndConditions = CType(FolderObj.Item("Terms"), String)
                Else
                    discussionBoard.TermsAndConditions = ""
                End If

                ' The list is split on ";" after dropping one trailing ";", so "General;Help;"
                ' gives two categories. An empty value gives an empty array.
                If FolderObj.Item("DiscussionBoardCategories") <> "" Then
                    suffix = FolderObj.Item("DiscussionBoardCategories").ToString
                    If FolderObj.Item("DiscussionBoardCategories").ToString.EndsWith(";") Then
                        suffix = suffix.Remove(suffix.Length - 1, 1)
                    End If
                    Dim categories() As String = Split(suffix, ";")
                    discussionBoard.Categories = Array.CreateInstance(GetType(DiscussionCategory), categories.Length)
                    For i = 0 To categories.Length - 1
                        discussionBoard.Categories(i) = New DiscussionCategory
                        ' Each category is tied to the board through the folder id.
                        discussionBoard.Categories(i).BoardID = CType(TInfo.Item("FolderID"), Long)
                        discussionBoard.Categories(i).Name = CType(categories(i), String)
                    Next
                Else

                    discussionBoard.Categories = Array.CreateInstance(GetType(DiscussionCategory), 0)


                End If

                ' New boards always start with these fixed upload types, allowed HTML tags and a
                ' maximum file size of 200000.
                discussionBoard.AcceptedExtensions = "bmp,conf,doc,gif,jpe,jpg,jpeg,png"
                discussionBoard.AcceptedHTML = "br,hr,b,i,u,a,div,ol,ul,li,blockquote,img,span,p,em,strong,font,pre,h1,h2,h3,h4,h5,h6,address"
                discussionBoard.MaxFileSize = 200000

                cdw.AddDiscussionBoard(discussionBoard)

                ' Inheritance is broken with Override set, and then the board's approvals and
                ' invalid permissions are cleared.
                Dim dIn As New Collection
                dIn.Add(TInfo.Item("FolderID"), "ItemID")
                dIn.Add("folder", "RequestType")
                dIn.Add(True, "Override")
                DisableItemInheritancev2_0(dIn)

                cdw.ClearApprovalsForBoard(CType(TInfo.Item("FolderID"), Long))
                cdw.ClearInvalidPermissionsForBoard(CType(TInfo.Item("FolderID"), Long))



            ElseIf bIsDiscussionForum Then

                Dim discussionForum As New Jallavik.Cms.DiscussionForum
                discussionForum.Id = CType(TInfo.Item("FolderID"), Long)
                ' CommentModerate, LockForum and CategoryID are read without a presence check.
                discussionForum.ModerateComments = CType(FolderObj.Item("CommentModerate"), Boolean)
                discussionForum.LockForum = CType(FolderObj.Item("LockForum"), Boolean)
                ' A non-numeric or non-positive SortOrder falls back to 1, so "0" or "abc" both
                ' give 1.
                If EkFunctions.IsNumeric(FolderObj.Item("SortOrder")) AndAlso FolderObj.Item("SortOrder") > 0 Then
                    discussionForum.SetSortOrder(Convert.ToInt32(FolderObj.Item("SortOrder")))
                Else
                    discussionForum.SetSortOrder(1)
                End If
                discussionForum.CategoryID = CType(FolderObj.Item("CategoryID"), Long)

                cdw.AddDiscussionForum(discussionForum)
            End If

            'add subscription properties                        
            If (EkFunctions.DoesKeyExist(FolderObj, "SubscriptionProperties") = True AndAlso Not FolderObj.Item("SubscriptionProperties") Is Nothing) Then
                ' Subscription settings are applied only when they break inheritance; otherwise
                ' the folder keeps the inherited ones.
                Dim subscriptionproperties As New Jallavik.Cms.SubscriptionPropertiesData
                subscriptionproperties = CType(CType(FolderObj.Item("SubscriptionProperties"), Jallavik.Cms.SubscriptionPropertiesData), Jallavik.Cms.SubscriptionPropertiesData)
                If subscriptionproperties.BreakInheritance = True Then
                    UpdateSubscriptionPropertiesForFolder(CType(TInfo.Item("FolderID"), Long), CType(FolderObj.Item("SubscriptionProperties"), Jallavik.Cms.SubscriptionPropertiesData))
                    If (EkFunctions.DoesKeyExist(FolderObj, "Subscriptions") = True) Then
                        ' The Subscriptions list is optional and is applied only together with
                        ' properties that break inheritance.
                        UpdateSubscriptionsForFolder(CType(TInfo.Item("FolderID"), Long), CType(FolderObj.Item("Subscriptions"), Collection))
                    End If
                End If
            End If
            'Metadata assignment
            Dim validateMetadataUpdate As Boolean = True
            ' The bypass key turns off the custom-field processing below, leaving only the blog
            ' fallback.
            If EkFunctions.DoesKeyExist(FolderObj, "ByPassMetadataUpateforFolder") AndAlso FolderObj.Item("ByPassMetadataUpateforFolder") = True Then
                validateMetadataUpdate = False
            End If
            ' All four conditions must hold. When any one fails, a blog that does not inherit
            ' metadata still gets the placeholder assignment in the Else branch.
            If validateMetadataUpdate = True AndAlso EkFunctions.DoesKeyExist(FolderObj, "folder_cfld_assignments") AndAlso EkFunctions.DoesKeyExist(TInfo, "break_inherit_button") AndAlso ValidateMetaInheritance(TInfo.Item("break_inherit_button")) Then

                ProcessCustomFields(CType(TInfo.Item("FolderID"), Long), CType(TInfo.Item("break_inherit_button"), String), CType(FolderObj.Item("folder_cfld_assignments"), String), CType(TInfo.Item("ParentID"), Long), False)

            Else
                ' Both conditions are evaluated because And does not short-circuit; the result is
                ' the same as with AndAlso.
                If metaInherit = 0 And bIsBlog Then

                    ' Add cf assignment to force it out of inheritance
                    Dim cfData As New Collection
                    cfData.Add(TInfo.Item("FolderID"), "FolderID")
                    ' CustomFieldID -1 is assigned as not required, in the current content
                    ' language.
                    cfData.Add(-1, "CustomFieldID")
                    cfData.Add(1, "Assigned")
                    cfData.Add(0, "Required")
                    cdw.AssignFieldToFolder(cfData, m_RequestInfo.ContentLanguage)

                    cfData = Nothing

                End If
            End If

            If (EkFunctions.DoesKeyExist(TInfo, "SitemapPath")) Then
                ' A sitemap path is written only when the folder does not inherit it. A missing
                ' SitemapPathInherit key stored 1, so such a path is ignored.
                If (TInfo.Item("SitemapPathInherit") <> 1) Then
                    AddFolderSitemapPath(CType(TInfo.Item("FolderID"), Long), CType(TInfo.Item("SitemapPath"), SitemapPath()))
                End If
            End If
            'LIBRARY: Check if there is a local library linked to the content library at this location:
            baselib = New Jallavik.Cms.Library.EkLibrary(m_RequestInfo)


            ' Disk folders are created only when the library supports them and the caller did not
            ' add a viaAPI key; the key's value is ignored.
            If baselib.IsFileSyetemFolderSupported And Not (EkFunctions.DoesKeyExist(FolderObj, "viaAPI")) Then
                strfolder = GetFolderPath(parentFolder)

                ' Avoids a double backslash at the root: "\Docs" with "Sub" gives "\Docs\Sub", and
                ' "\" gives "\Sub".
                If strfolder <> "\" Then
                    FolderDir = strfolder & "\" & FolderName
                Else
                    FolderDir = strfolder & FolderName
                End If

                ' After HTML decoding, spaces become underscores and dots are dropped, e.g.
                ' "\My Docs.v2" becomes "\My_Docsv2".
                FolderDir = EkFunctions.HtmlDecode(FolderDir)
                FolderDir = Replace(FolderDir, " ", "_")
                FolderDir = Replace(FolderDir, ".", "")
                ColVals.Add(FolderDir, "SubFolder")
                ColVals.Add(FolderName, "FolderName")
                ColVals.Add(TInfo.Item("FolderID"), "FolderID")
                ColVals.Add(FolderObj.Item("ParentID"), "ParentID")
                ' The absolute image and file directories are read without a presence check, so
                ' both are required in this step.
                ColVals.Add(CType(FolderObj.Item("AbsImageDirectory"), String), "AbsImageDirectory")
                ColVals.Add(CType(FolderObj.Item("AbsFileDirectory"), String), "AbsFileDirectory")

                ' The main location is tried first; the load-balance paths are tried only when it
                ' fails.
                validFS = baselib.CreateFSlibFolders(ColVals)

                If (validFS = False) Then

                    ' Without both counts no fallback is tried, and the method finishes normally.
                    If (EkFunctions.DoesKeyExist(FolderObj, "LoadBalanceImageCount") = True) AndAlso (EkFunctions.DoesKeyExist(FolderObj, "LoadBalanceFileCount") = True) Then

                        ilc = CType(FolderObj.Item("LoadBalanceImageCount"), Long)

                        If ilc <> 0 Then

                            ilci = 1

                            ' Tries LoadBalanceImagePath_1 through _N in order and stops at the
                            ' first success. With a count of 3, path 2 succeeding skips path 3.
                            While ilci <= ilc

                                suffix = "LoadBalanceImagePath_" & ilci
                                subfolder = CType(FolderObj.Item(suffix), String)


                                validFS = baselib.CreateLoadBalancefolders(subfolder, FolderDir)
                                If (validFS = True) Then
                                    Exit While
                                End If
                                ilci += 1
                            End While

                        End If
                        ' validFS is overwritten by the file loop, so the final check reflects the
                        ' file paths whenever LoadBalanceFileCount is non-zero. With a count of 0,
                        ' the image result stands.
                        ilc = CType(FolderObj.Item("LoadBalanceFileCount"), Long)

                        If ilc <> 0 Then

                            ilci = 1

                            While ilci <= ilc

                                suffix = "LoadBalanceFilePath_" & ilci
                                subfolder = CType(FolderObj.Item(suffix), String)


                                validFS = baselib.CreateLoadBalancefolders(subfolder, FolderDir)
                                If (validFS = True) Then
                                    Exit While
                                End If
                                ilci += 1
                            End While

                        End If

                        ' The inserted folder is found again by name and deleted before the error
                        ' is raised.
                        If (validFS = False) Then


                            TInfo = Nothing
                            Dim message As String = "An error occurred will trying to create the subfolders on the file system. The most common source of the error is that the IIS user does not have read/write access to that part of the file system. The operation is canceled."
                            TInfo = cdw.GetChildContentFolderByNamev2_0(CType(FolderObj.Item("ParentID"), Long), FolderName)
                            validFS = DeleteContentFolderv2_0(TInfo)
                            Throw New Exception(message)

                        End If
                    End If
                End If


            End If

            returnValue = False

        Catch ex As Exception
            ' Every failure, including the permission and validation errors above, goes through
            ' EkException.ThrowException, and Finally releases the working references.
            EkException.ThrowException(ex)
        Finally
            baselib = Nothing
            TInfo = Nothing
            dtColl1 = Nothing
            cdw = Nothing
        End Try

        Return returnValue
    End Function

End Class
