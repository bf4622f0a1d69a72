' Updates a content folder's stored properties from a keyed Collection, then brings everything
' that depends on them into line: the linked template, blog settings and permissions, inheritance
' of metadata, sitemap path and XML configuration down the folder tree, the content-searchable
' inheritance of child folders, and the names of linked file-system library folders. The method
' first reads the folder as stored, then checks permission, the root-template rule and that no
' sibling has the same name. It then normalizes the incoming Collection and hands it to
' EkContentRW for the write. Later steps compare the stored state (cOldFolder) with the submitted
' values (cFolder) and decide from each inheritance flag how to re-point inheritance. The parent
' folder's record is loaded lazily on first need and reused.
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.SearchIndexService
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Core.Common
Imports Jallavik.Cms.Core.Settings.RedirectToMobile
Imports Jallavik.Cms.BusinessObject.Localization
Imports Jallavik.Cms.Core.Services
Imports Jallavik.Cms.Core.Domain
Imports Jallavik.Cms.BusinessObject.Settings.AssetMgt
Imports Jallavik.Cms.Interfaces.Xliff
Imports Jallavik.Cms.Core.Domain.Xliff
Imports Jallavik.Cms.Interfaces.QuickLinks
Imports Jallavik.Cms.Core.Domain.QuickLinks
Imports System.Data.SqlClient
Imports Jallavik.Cms.Content.Comment
Partial Public Class EkContent
  Implements Jallavik.Cms.DataIO.IPermission

#Region "Members"

#End Region
#Const IsAzureDB = "False"
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' overload the UpdateFolderProperties to account for inheritance (2.0)
  ''' </summary>
  ''' <param name="cFolder">Collection of folder properties to be updated</param>
  ''' -----------------------------------------------------------------------------
  Public Function UpdateFolderPropertiesv2_0(ByVal cFolder As Collection) As Boolean
    Dim cTemplate As New Collection
    Dim TemplateReader As DataIO.EkContentRW
    Dim cNewTemplate As Collection
    Dim cOldFolder As Collection
    ' Starts empty so the Count = 0 checks further down load the parent record only when a step
    ' first needs it; every later step then reuses the same collection.
    Dim cOldParentFolder As New Collection
    Dim cXmlConfig As New Collection
    Dim nParentID As Long
    Dim cTempFolder As Collection
    ' Holds the stored sitemap inheritance source until a branch below replaces it, so the branch
    ' for an unchanged flag recurses with the old source.
    Dim nInheritSitemapFrom As Long
    Dim cInheritItem As Collection

    Dim bPreviousMetadataInheritance As Boolean = False
    Dim nPreviousSitemapInherit As Boolean = False
    Dim bCurrentSitemapPathInherit As Boolean = False
    Dim bPreviousSitemapPathInherit As Boolean = False
    Dim nXmlInheritedFrom As Long
    Dim bCurrentXmlInherit As Boolean
    Dim i As Long
    Dim fsbRead As New DataIO.EkLibraryRW(m_RequestInfo)
    Dim cBlog As New Collection
    Dim e_blog_Visibility As Common.EkEnumeration.BlogVisibility
    Dim defaultTipIcon As String = ""
    Dim InheritMetadataFrom As Long = 0

    Try
      TemplateReader = New DataIO.EkContentRW(m_RequestInfo)
      ' Snapshot of the stored folder; FolderType, ParentID, the template and every "previous"
      ' inheritance flag below are read from this and not from the caller's values.
      cOldFolder = TemplateReader.GetFolderInfov2_0(cFolder.Item("FolderID"), True, False, False) 'Folder as it exists before tweaks

      ' Throws only when the caller lacks EditFolders on the folder and also lacks the role for
      ' this folder kind: CommerceAdmin for catalog folders, or EditorAdmin on the folder for any
      ' other type.
      If Not IsAllowed(cFolder.Item("FolderID"), 0, "folder", "EditFolders", 0) AndAlso (cOldFolder.Item("FolderType") = EkEnumeration.FolderType.Catalog AndAlso Not IsARoleMember(Common.EkEnumeration.CmsRoleIds.CommerceAdmin, m_RequestInfo.CallerId, False) OrElse Not cOldFolder.Item("FolderType") = Common.EkEnumeration.FolderType.Catalog AndAlso Not IsARoleMemberForFolder(Common.EkEnumeration.CmsRoleIds.EditorAdmin, cFolder.Item("FolderID"), m_RequestInfo.CallerId, False)) Then
        Throw New Exception(GetMessage("com: user does not have permission"))
      End If
      ' The root folder (ID 0) must keep a template; a blank or whitespace-only name is rejected
      ' before anything is written.
      If Trim(cFolder.Item("TemplateFileName")) = "" And CLng(cFolder.Item("FolderID")) = 0 Then
        Throw New Exception(GetMessage("com: root folder must have template"))
      End If

      nParentID = cOldFolder.Item("ParentID")

      'Primary template
      Dim OldTemplateName As String = cOldFolder.Item("TemplateFileName")
      ' Stored template names may carry extra text after a space, so only the part before the
      ' first space is kept for the later comparison.
      OldTemplateName = OldTemplateName.Split(" ")(0)

      cTemplate.Add(OldTemplateName, "TemplateFileName")
      If Jallavik.Cms.Common.EkFunctions.IsNumeric(cOldFolder.Item("TemplateID")) Then
        cTemplate.Add(CLng(cOldFolder.Item("TemplateID")), "TemplateID")
      Else
        cTemplate.Add(0L, "TemplateID")
      End If
      nInheritSitemapFrom = cOldFolder("InheritSitemapFrom")


      ' Looks under the stored parent for a sibling with the submitted name; a match with the same
      ' ID is this folder itself, so renaming a folder to its own name still passes.
      cTempFolder = TemplateReader.GetChildContentFolderByNamev2_0(nParentID, cFolder.Item("FolderName"))

      If cTempFolder.Count <> 0 Then
        If cTempFolder("FolderID") <> CLng(cFolder.Item("FolderID")) Then
          Throw New Exception("com: subfolder already exists")
        End If
      End If

      'Checking for if IsContentSearchable changed. Updating the inherited child folders 
      If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "IsContentSearchableInherited") AndAlso Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cOldFolder, "IsContentSearchableInherited") Then
        ' Runs when the submitted flag is False and the stored flag was True, that is, when this
        ' folder stops inheriting; child folders that still inherit are re-pointed to this folder
        ' as their source.
        If (Not cFolder.Item("IsContentSearchableInherited") And cFolder.Item("IsContentSearchableInherited") = False) And CBool(cOldFolder.Item("IsContentSearchableInherited")) <> cFolder.Item("IsContentSearchableInherited") Then
          Dim childfolders() As Jallavik.Cms.FolderData = Me.GetChildFolders(cFolder.Item("FolderID"), True, 0)
          For Each folderData As Jallavik.Cms.FolderData In childfolders
            If folderData.IsContentSearchableInherited Then
              folderData.IsContentSearchableInheritedFrom = cFolder.Item("FolderID")
              UpdateFolder(folderData)
            End If
          Next
        End If
        ' Runs when the folder starts inheriting (stored False, submitted True); it copies the
        ' parent's source ID into cFolder, and removes any existing key first because Collection
        ' keys must be unique.
        If (cFolder.Item("IsContentSearchableInherited") And cFolder.Item("IsContentSearchableInherited") = True) And CBool(cOldFolder.Item("IsContentSearchableInherited")) <> cFolder.Item("IsContentSearchableInherited") Then
          Dim parentfolder As Jallavik.Cms.FolderData = Me.GetFolderById(nParentID)
          If cFolder.Item("IsContentSearchableInheritedFrom") IsNot Nothing Then
            cFolder.Remove("IsContentSearchableInheritedFrom")
            cFolder.Add(parentfolder.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")
          Else
            cFolder.Add(parentfolder.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")
          End If
        End If
      End If
      ' The root cannot inherit, so its sitemap and metadata inheritance keys are forced off;
      ' Remove assumes the caller supplied these keys, because Collection.Remove throws on a
      ' missing key.
      If (cFolder.Item("FolderID") = 0) Then
        cFolder.Remove("SitemapPathInherit")
        cFolder.Add(False, "SitemapPathInherit")
        cFolder.Remove("InheritMetadata")
        cFolder.Add(0, "InheritMetadata")
        cFolder.Remove("InheritMetadataFrom")
        cFolder.Add(0, "InheritMetadataFrom")
      End If
      If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "FolderType") Then
        cFolder.Remove("FolderType")
      End If
      If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "ParentID") Then
        cFolder.Remove("ParentID")
      End If

      ' FolderType and ParentID are always rewritten from the stored folder, so this call can
      ' neither change a folder's type nor move it.
      cFolder.Add(cOldFolder.Item("FolderType"), "FolderType")
      cFolder.Add(cOldFolder.Item("ParentID"), "ParentID")
      ' Assumes cFolder holds InheritMetadataFrom; it is always recomputed below from the
      ' inheritance state and never taken from the caller.
      cFolder.Remove("InheritMetadataFrom")
      ' Picks the metadata source. If the folder is newly inheriting, the source is the parent's
      ' own source when the parent inherits, or else the parent's ID; for example, parent 5
      ' inheriting from 1 gives 1. If the folder already inherited, the stored source is kept.
      ' Otherwise the folder is its own source.
      If cFolder("InheritMetadata") = 1 And cFolder("FolderID") <> 0 Then
        'previous parent folders inheritance id
        If cOldFolder("InheritMetadata") = 0 Then
          If cOldParentFolder Is Nothing OrElse cOldParentFolder.Count = 0 Then
            cOldParentFolder = TemplateReader.GetFolderInfov2_0(cOldFolder("ParentID"), True, False, False)
          End If
          If cOldParentFolder("InheritMetadata") Then
            InheritMetadataFrom = cOldParentFolder("InheritMetadataFrom")
          Else
            InheritMetadataFrom = cOldParentFolder("FolderID")
          End If
          cFolder.Add(InheritMetadataFrom, "InheritMetadataFrom")
        Else
          InheritMetadataFrom = cOldFolder("InheritMetadataFrom")
          cFolder.Add(InheritMetadataFrom, "InheritMetadataFrom")
        End If
      Else
        InheritMetadataFrom = cFolder("FolderID")
        cFolder.Add(InheritMetadataFrom, "InheritMetadataFrom")
      End If
      'update the folder
      TemplateReader.UpdateFolderPropertiesv2_0(cFolder)

      Dim CTemplateName As String = cFolder.Item("TemplateFileName")
      cFolder.Remove("TemplateFileName")
      ' Cuts off any text from the first "(" and trailing spaces, e.g. "main.aspx (Default)"
      ' becomes "main.aspx".
      cFolder.Add(CTemplateName.ToString().Split("(")(0).TrimEnd(), "TemplateFileName")   'remove extra info.
      If CStr(cFolder.Item("TemplateFileName")) <> "" Then
        ' The template is relinked only when the cleaned name differs from the stored one; an
        ' unchanged name leaves the template link untouched.
        If cTemplate.Item("TemplateFileName") <> CStr(cFolder.Item("TemplateFileName")) AndAlso CStr(cFolder.Item("TemplateFileName")) <> "" Then
          ' A TemplateSubType is passed to the lookup when the caller supplied one, and 0
          ' otherwise.
          If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "TemplateSubType") Then
            cNewTemplate = TemplateReader.GetTemplateByNamev2_0(cFolder.Item("TemplateFileName"), cFolder("TemplateSubType"))
          Else
            cNewTemplate = TemplateReader.GetTemplateByNamev2_0(cFolder.Item("TemplateFileName"), 0)
          End If

          ' When the lookup returns no TemplateID, an empty result creates a new template from
          ' cFolder, while a non-empty result reuses the folder's previous template ID.
          If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cNewTemplate, "TemplateID") Then
            If cNewTemplate.Count = 0 Then
              Dim nNewTemplateID As Long = 0
              nNewTemplateID = AddTemplatev2_0(cFolder)
              cNewTemplate.Add(nNewTemplateID, "TemplateID")
            Else
              cNewTemplate.Add(cTemplate.Item("TemplateID"), "TemplateID")
            End If
          End If
          cNewTemplate.Add(CLng(cFolder.Item("FolderID")), "FolderID")
          TemplateReader.LinkTemplateToFolderv2_0(cNewTemplate)
          'update old templates inheritance flag
          TemplateReader.UpdateTemplateInheritance(cFolder.Item("FolderID"), False)
        End If
      Else
        'update old templates inheritance flag
        TemplateReader.UpdateTemplateInheritance(cFolder.Item("FolderID"), True)
      End If
      ' Only the presence of the isblog key matters, not its value. The keys read here must all
      ' exist in cFolder, because Collection.Item throws on a missing key.
      If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "isblog") Then
        e_blog_Visibility = 0
        cBlog.Add(cFolder.Item("blog_visibility"), "blog_visibility")
        ' Any blog_visibility above 0 is treated as private, and 0 or less as public.
        If cFolder.Item("blog_visibility") > 0 Then e_blog_Visibility = EkEnumeration.BlogVisibility.Private Else e_blog_Visibility = EkEnumeration.BlogVisibility.Public
        If cFolder.Item("blogtitle") <> "" Then cBlog.Add(cFolder.Item("blogtitle"), "blogtitle") Else cBlog.Add("", "blogtitle")
        cBlog.Add(cFolder.Item("postsvisible"), "postsvisible")
        cBlog.Add(cFolder.Item("enablecomments"), "enablecomments")
        cBlog.Add(cFolder.Item("moderatecomments"), "moderatecomments")
        cBlog.Add(cFolder.Item("requireauthentication"), "requireauthentication")
        If cFolder.Item("notifyurl") <> "" Then cBlog.Add(cFolder.Item("notifyurl"), "notifyurl") Else cBlog.Add("", "notifyurl")
        If cFolder.Item("blogcategories") <> "" Then
          ' A trailing separator is dropped, e.g. "News;Tech;" is saved as "News;Tech".
          If cFolder("blogcategories").ToString.EndsWith(";") Then
            defaultTipIcon = cFolder("blogcategories").ToString
            defaultTipIcon = defaultTipIcon.Remove(defaultTipIcon.Length - 1, 1)
            cBlog.Add(defaultTipIcon, "blogcategories")
          Else
            cBlog.Add(cFolder.Item("blogcategories"), "blogcategories")
          End If
        Else
          cBlog.Add("", "blogcategories")
        End If
        If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "blogroll") AndAlso cFolder.Item("blogroll") IsNot Nothing Then
          cBlog.Add(cFolder.Item("blogroll"), "blogroll")
        Else
          cBlog.Add(Nothing, "blogroll")
        End If
        cBlog.Add(cFolder("FolderID"), "blogID")
        TemplateReader.UpdateBlog(cBlog)
        ' Builds the argument set for the permission helpers. In both visibility cases item
        ' inheritance is disabled first, and the private setting is then switched on or off to
        ' match.
        Dim bypass As New Collection
        bypass.Add(cFolder("FolderID"), "ItemID")
        bypass.Add("folder", "RequestType")
        bypass.Add("true", "ByPass")
        If e_blog_Visibility = EkEnumeration.BlogVisibility.Private Then
          pDisableItemInheritancev2_0(bypass)
          EnableItemPrivateSettingv2_0(bypass, True)
        Else
          pDisableItemInheritancev2_0(bypass)
          DisableItemPrivateSettingv2_0(bypass, True)
        End If
        bypass = Nothing
      End If
      If (cOldFolder("FolderID") = 0) Then
        bPreviousSitemapPathInherit = False
      Else
        bPreviousSitemapPathInherit = IIf(cFolder.Item("InheritMetadata") = 1, True, False)
      End If
      If cOldFolder("InheritMetadata") = 1 Then
        bPreviousMetadataInheritance = True
      End If
      If bPreviousMetadataInheritance <> bPreviousSitemapPathInherit Then
        If cOldParentFolder Is Nothing OrElse cOldParentFolder.Count = 0 Then
          cOldParentFolder = TemplateReader.GetFolderInfov2_0(cOldFolder("ParentID"), True, False, False)
        End If
      End If
      ' Only a change in metadata inheritance, in either direction, pushes InheritMetadataFrom
      ' down the subtree.
      If bPreviousMetadataInheritance <> bPreviousSitemapPathInherit Then
        'metadata inheritance checking for delete and add.
        MetadataInheritanceRecursion(cFolder("FolderID"), InheritMetadataFrom, 1)
      End If

      If (cOldFolder("FolderID") = 0) Then
        bCurrentSitemapPathInherit = False
      Else
        ' The submitted sitemap flag is compared below with the stored InheritSitemap value of 1,
        ' and the root again counts as not inheriting.
        bCurrentSitemapPathInherit = cFolder.Item("SitemapPathInherit")
      End If
      If cOldFolder.Item("InheritSitemap") = 1 Then
        nPreviousSitemapInherit = True
      End If
      If nPreviousSitemapInherit <> bCurrentSitemapPathInherit Then
        If cOldParentFolder Is Nothing OrElse cOldParentFolder.Count = 0 Then
          cOldParentFolder = TemplateReader.GetFolderInfov2_0(cOldFolder("ParentID"), True, False, False)
        End If
      End If
      If nPreviousSitemapInherit <> bCurrentSitemapPathInherit Then
        ' When the folder starts inheriting, its source becomes the parent's source, or the parent
        ' itself if the parent does not inherit, and the parent's SitemapPath is sent down the
        ' tree. When it stops inheriting, the folder becomes its own source and keeps its
        ' submitted path.
        If bCurrentSitemapPathInherit Then
          If cOldParentFolder.Item("InheritSitemap") Then
            nInheritSitemapFrom = cOldParentFolder.Item("InheritSitemapFrom")
          Else
            nInheritSitemapFrom = cOldParentFolder.Item("FolderID")
          End If
          TemplateReader.SetItemSitemapInheritance(cFolder("FolderID"), EkEnumeration.CMSBoolean.True, nInheritSitemapFrom)
          SitemapInheritanceRecursion(cFolder.Item("FolderID"), nInheritSitemapFrom, 1, cOldParentFolder.Item("SitemapPath"))
        Else
          nInheritSitemapFrom = cFolder.Item("FolderID")

          AddFolderSitemapPath(cFolder.Item("FolderID"), cFolder.Item("SitemapPath"))
          TemplateReader.SetItemSitemapInheritance(cFolder.Item("FolderID"), EkEnumeration.CMSBoolean.False, nInheritSitemapFrom)
          SitemapInheritanceRecursion(cFolder.Item("FolderID"), nInheritSitemapFrom, 1, Nothing)
        End If
      Else
        ' With the flag unchanged, the submitted path is stored and sent down the tree. A folder
        ' that does not inherit but still points at another source is reset to point at itself.
        If nPreviousSitemapInherit Or Not bCurrentSitemapPathInherit Then
          AddFolderSitemapPath(cFolder.Item("FolderID"), cFolder.Item("SitemapPath"))
          If nInheritSitemapFrom <> cFolder.Item("FolderID") And Not bCurrentSitemapPathInherit Then
            TemplateReader.SetItemSitemapInheritance(cFolder.Item("FolderID"), EkEnumeration.CMSBoolean.False, cFolder.Item("FolderID"))
          End If
          SitemapInheritanceRecursion(cFolder.Item("FolderID"), nInheritSitemapFrom, 1, cFolder.Item("SitemapPath"))
        Else
          If (cOldFolder("FolderID") = 0) Then
            nInheritSitemapFrom = cFolder.Item("FolderID")
            AddFolderSitemapPath(cFolder.Item("FolderID"), cFolder.Item("SitemapPath"))
            TemplateReader.SetItemSitemapInheritance(cFolder.Item("FolderID"), EkEnumeration.CMSBoolean.False, nInheritSitemapFrom)
            SitemapInheritanceRecursion(cFolder.Item("FolderID"), nInheritSitemapFrom, 1, Nothing)
          End If
        End If
      End If


      If (cOldFolder("FolderID") = 0) Then
        bCurrentXmlInherit = False
      Else
        ' The XML inheritance flag is compared with the stored one. On a change, the folder either
        ' takes its own configuration and becomes the source for its subtree, or inherits from the
        ' parent's source, worked out in the same way as for sitemaps.
        bCurrentXmlInherit = cFolder.Item("XmlInherited")
      End If
      If CBool(cOldFolder("XmlInherited")) <> bCurrentXmlInherit Then
        If cOldFolder("XmlInherited") Then
          ' delete all xml configurations for all content in this folder and it's sub-folders.
          TemplateReader.DisableItemXmlInheritance(cOldFolder("FolderID"), "folder")

          ' set this folder's xml configurations back to it's current config.
          If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "XmlConfiguration") AndAlso cFolder.Item("XmlConfiguration") Then
            cXmlConfig.Add(cOldFolder.Item("FolderID"), "FolderID")
            cXmlConfig.Add("", "ContentID")
            cXmlConfig.Add(cFolder.Item("XmlConfiguration"), "CollectionID")
            TemplateReader.LinkXmlConfigToItem(cXmlConfig)
          End If

          'Make all subfolders inherit the right xmlconfig
          XmlInheritanceRecursion(cOldFolder("FolderID"), cOldFolder("FolderID"), 1)
        Else
          If cOldParentFolder Is Nothing OrElse cOldParentFolder.Count = 0 Then
            cOldParentFolder = TemplateReader.GetFolderInfov2_0(cOldFolder("ParentID"), True, False, False)
          End If
          If cOldParentFolder.Item("XmlInherited") Then
            nXmlInheritedFrom = cOldParentFolder.Item("XmlInheritedFrom")
          Else
            nXmlInheritedFrom = cOldParentFolder.Item("FolderID")
          End If
          TemplateReader.SetItemXmlInheritance(cOldFolder.Item("FolderID"), "folder", nXmlInheritedFrom)

          'Remove folder's configuration (done after it is inherited from parent)
          If CBool(cOldFolder("XmlConfiguration").Count) Then
            cXmlConfig.Add(cOldFolder.Item("FolderID"), "FolderID")
            cXmlConfig.Add("", "ContentID")

            cXmlConfig.Add(cOldFolder.Item("XmlConfiguration")("CollectionID"), "CollectionID")
            TemplateReader.DeleteXmlConfigToItemLink(cXmlConfig)
          End If

          XmlInheritanceRecursion(cOldFolder("FolderID"), nXmlInheritedFrom, 1)
        End If

      Else
        ' With the flag unchanged and the folder not inheriting, the old link is deleted and the
        ' submitted one added. The keys are removed in between so the same Collection can be
        ' refilled without duplicate-key errors.
        If Not cOldFolder("XmlInherited") Then
          If CBool(cOldFolder("XmlConfiguration").Count) Then
            cXmlConfig.Add(cOldFolder.Item("FolderID"), "FolderID")
            cXmlConfig.Add("", "ContentID")
            cXmlConfig.Add(cOldFolder("XmlConfiguration")("CollectionID"), "CollectionID")
            TemplateReader.DeleteXmlConfigToItemLink(cXmlConfig)
            cXmlConfig.Remove("FolderID")
            cXmlConfig.Remove("ContentID")
            cXmlConfig.Remove("CollectionID")
          End If
          If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cFolder, "XmlConfiguration") AndAlso cFolder.Item("XmlConfiguration") Then
            cXmlConfig.Add(cOldFolder.Item("FolderID"), "FolderID")
            cXmlConfig.Add("", "ContentID")
            cXmlConfig.Add(cFolder.Item("XmlConfiguration"), "CollectionID")
            TemplateReader.LinkXmlConfigToItem(cXmlConfig)
          End If
        End If

      End If
      ' For library folder types 1 and 2, any linked file-system library record has its stored
      ' CmsFolderName updated to the new folder name.
      For i = 1 To 2
        cInheritItem = fsbRead.GetFileSysLibFolder(cFolder.Item("FolderID"), i)
        If cInheritItem.Count <> 0 Then
          cInheritItem.Remove("CmsFolderName")
          cInheritItem.Add(cFolder.Item("FolderName"), "CmsFolderName")
          fsbRead.updateFileSysLibFolder(cInheritItem)
        End If
        cInheritItem = Nothing
      Next
      ' Returns False on the success path as well; callers learn of failure only through the
      ' exception raised in the Catch block.
      Return False
    Catch Err As Exception
      ' Every failure, including the permission, template and duplicate-name checks above, goes to
      ' EkException.ThrowException.
      EkException.ThrowException(Err)
    Finally
      TemplateReader = Nothing
      cTempFolder = Nothing
      cOldFolder = Nothing
      cTemplate = Nothing
      cNewTemplate = Nothing
      cXmlConfig = Nothing
      cOldParentFolder = Nothing
      cBlog = Nothing
    End Try
  End Function

End Class
