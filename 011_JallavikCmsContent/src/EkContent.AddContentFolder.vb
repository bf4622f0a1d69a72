' Builds a new content folder by flattening a FolderData request into a keyed Collection of named
' settings and handing it to the Collection-based AddContentFolderv2_0 overload. Library settings
' and load-balance paths are pulled from an EkLibrary created on the current request info and
' added alongside the request fields. After that call, the folder id is read back from the same
' collection. When the request does not inherit, DisableItemInheritancev2_0 is called for that
' folder before the id is copied onto the request.
Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements IPermission

    ''' <summary>
    ''' Request is ByRef so its Id can be filled in from the FolderID entry once the overload has
    ''' run.
    ''' </summary>
    Public Function AddContentFolderv2_0(ByRef Request As FolderData) As Boolean

        'Check if folder name is reserved.
        If (ValidateFolderName(Request.Name) = False) Then
            ' The name is rejected before any collection is built or any library lookup happens,
            ' so a reserved name has no side effects.
            Throw New Exception(GetMessage("com: reserved folder name"))
        End If
        ' Keys in a Visual Basic Collection must be unique, so adding any key below twice would
        ' throw; each key is added on exactly one branch.
        Dim parameters As Collection = New Collection()
        parameters.Add(Request.Name, "FolderName")
        parameters.Add(Request.Description, "FolderDescription")
        parameters.Add(Request.ParentId, "ParentID")
        parameters.Add(Request.TemplateFileName, "TemplateFileName")
        parameters.Add(Request.IsHidden, "IsHidden")
        parameters.Add(Request.StyleSheet, "StyleSheet")
        parameters.Add(Request.SitemapInherited, "SitemapPathInherit")
        parameters.Add(Request.SitemapPath, "SitemapPath")
        parameters.Add(Request.MetaInherited, "InheritMetadata")
        parameters.Add(Request.MetaInheritedFrom, "InheritMetadataFrom")

        'LBPaths
        Dim LibObj As Library.EkLibrary = New Library.EkLibrary(Me.m_RequestInfo)
        ' Each returned entry is itself a keyed Collection read through its LoadBalancePath item.
        Dim rsLB As Collection = LibObj.GetAllLBPaths("images")
        Dim cLB As Collection
        Dim i As Integer = 0
        Dim j As Integer = 0
        If (rsLB.Count <> 0) Then
            For Each cLB In rsLB
                i = i + 1
                ' Keys are numbered from 1, so two image paths give LoadBalanceImagePath_1 and
                ' LoadBalanceImagePath_2 with a count of 2.
                parameters.Add(EkFunctions.TellaraMapPath(cLB("LoadBalancePath")), "LoadBalanceImagePath_" & i)
            Next
        End If
        ' The count is added even when no paths exist, in which case it is 0 and no numbered keys
        ' are present.
        parameters.Add(i, "LoadBalanceImageCount")

        rsLB = Nothing
        ' File paths reuse the same loop pattern but keep their own counter j, so image and file
        ' numbering are independent.
        rsLB = LibObj.GetAllLBPaths("files")
        If (rsLB.Count <> 0) Then
            For Each cLB In rsLB
                j = j + 1
                parameters.Add(EkFunctions.TellaraMapPath(cLB("LoadBalancePath")), "LoadBalanceFilePath_" & j)
            Next
        End If
        parameters.Add(j, "LoadBalanceFileCount")

        'Blogs
        If (Request.FolderType = FolderType.Blog) Then
            ' Each folder-type flag is added only for its matching type; for other types the key
            ' is absent rather than False.
            parameters.Add(True, "IsBlog")
        End If

        'Community Folder
        If (Request.FolderType = FolderType.Community) Then
            parameters.Add(True, "IsCommunityFolder")
        End If

        'Discussion Board
        If (Request.FolderType = FolderType.DiscussionBoard) Then
            parameters.Add(True, "IsDiscussionBoard")
        End If

        'Discussion Forum
        If (Request.FolderType = FolderType.DiscussionForum) Then
            parameters.Add(True, "IsDiscussionForum")
        End If

        'IsDomain
        If (Request.FolderType = FolderType.Domain) Then
            parameters.Add(True, "IsDomain")
        End If

        'IsCatalog
        If (Request.FolderType = FolderType.Catalog) Then
            parameters.Add(True, "IsCatalog")
        End If


        'Library image and file directory
        Dim settings As Collection = LibObj.GetLibrarySettingsv2_0()
        Dim absDir As String = settings.Item("ImageDirectory")
        ' The configured library directories are passed through TellaraMapPath before being sent
        ' as absolute paths.
        parameters.Add(EkFunctions.TellaraMapPath(absDir), "AbsImageDirectory")
        absDir = settings.Item("FileDirectory")
        parameters.Add(EkFunctions.TellaraMapPath(absDir), "AbsFileDirectory")

        'XML configuration
        parameters.Add(Request.XmlInherited, "XmlInherited")
        parameters.Add(Request.XmlConfiguration, "XmlConfiguration")

        'Publish Content as PDF.
        If (Request.PublishPdfActive) Then
            ' PDF wins when both publish options are set, so at most one of the two flags is True.
            parameters.Add(True, "PublishPdfActive")
            parameters.Add(False, "PublishHtmlActive")
        ElseIf (Request.PublishHtmlActive) Then
            parameters.Add(False, "PublishPdfActive")
            parameters.Add(True, "PublishHtmlActive")
        Else
            parameters.Add(False, "PublishPdfActive")
            parameters.Add(False, "PublishHtmlActive")
        End If

        'Folder domain
        If (Request.IsDomainFolder) AndAlso (Request.DomainProduction IsNot Nothing) AndAlso (0 < Request.DomainProduction.Length) Then
            ' The domain branch runs only when a non-empty production domain is given; otherwise
            ' only the IsDomainFolder value is sent, with no domain keys.
            parameters.Add(True, "IsDomainFolder")
            Dim domainStaging As String = Request.DomainStaging
            Dim domainProduction As String = Request.DomainProduction
            If (Nothing Is domainStaging) Then
                domainStaging = ""
            End If
            If (domainStaging.EndsWith("/")) Then
                ' Only one trailing slash is removed, so "abc/" becomes "abc" but "abc//" becomes
                ' "abc/".
                domainStaging = domainStaging.Substring(0, domainStaging.Length - 1)
            End If
            If (domainProduction.EndsWith("/")) Then
                domainProduction = domainProduction.Substring(0, domainProduction.Length - 1)
            End If
            If (domainStaging = "") Then
                ' An empty staging domain falls back to the trimmed production domain, so both
                ' keys always carry a value.
                domainStaging = domainProduction
            End If
            parameters.Add(domainStaging, "DomainStaging")
            parameters.Add(domainProduction, "DomainProduction")
        Else
            parameters.Add(Request.IsDomainFolder, "IsDomainFolder")
        End If

        'Taxonomy
        parameters.Add(Request.TaxonomyInherited, "InheritTaxonomy")
        parameters.Add(Request.TaxonomyInheritedFrom, "InheritTaxonomyFrom")
        parameters.Add(Request.CategoryRequired, "CategoryRequired")

        Dim taxIDs As String = ""
        If (Request.FolderTaxonomy IsNot Nothing) AndAlso (Request.FolderTaxonomy.Length > 0) Then
            For Each tax As TaxonomyBaseData In Request.FolderTaxonomy
                If (taxIDs.Length = 0) Then
                    ' Builds a comma-separated list with no leading comma; taxonomy ids 4 and 9
                    ' give "4,9", and a null or empty array gives "".
                    taxIDs &= tax.TaxonomyId
                Else
                    taxIDs = taxIDs & "," & tax.TaxonomyId
                End If
            Next
        End If
        parameters.Add(taxIDs, "TaxonomyList")

        'Flag
        parameters.Add(Request.FlagInherited, "InheritFlag")
        parameters.Add(Request.FlagInheritedFrom, "InheritFlagFrom")
        Dim flagIDs As String = ""
        If (Request.FolderFlags IsNot Nothing) AndAlso (Request.FolderFlags.Length > 0) Then
            For Each Spec As FlagDefData In Request.FolderFlags
                If (flagIDs.Length = 0) Then
                    ' Flag definition ids are joined the same way as taxonomy ids, for example
                    ' "3,8".
                    flagIDs &= Spec.ID
                Else
                    flagIDs = flagIDs & "," & Spec.ID
                End If
            Next
        End If
        parameters.Add(flagIDs, "FlagList")

        'Cfld
        If Not (Request.IsMetaInherited) Then
            ' The metadata assignment list is sent only when inheritance is off; when inherited,
            ' only break_inherit_button False is added.
            parameters.Add(True, "break_inherit_button")
            Dim metainfo As String = ""
            If (Nothing IsNot Request.FolderMetadata) AndAlso (Request.FolderMetadata.Length > 0) Then
                For Each oData As ContentMetaData In Request.FolderMetadata
                    metainfo &= "Assigned_" & oData.Id.ToString() & " "
                    ' Each entry ends in a space; metadata 5 required and 7 optional gives
                    ' "Assigned_5 Required_5 Assigned_7 ". IIf evaluates both branches, which is
                    ' harmless here.
                    metainfo += IIf(oData.Required, "Required_" & oData.Id.ToString() & " ", "")
                Next
            End If
            parameters.Add(metainfo, "folder_cfld_assignments")

        Else
            parameters.Add(False, "break_inherit_button")
        End If

        'Alias
        parameters.Add(Request.AliasInherited, "InheritAlias")
        parameters.Add(Request.AliasInheritedFrom, "InheritAliasFrom")
        parameters.Add(Request.AliasRequired, "AliasRequired")

        parameters.Add(Request.IscontentSearchable, "IscontentSearchable")
        parameters.Add(Request.IsContentSearchableInherited, "IsContentSearchableInherited")
        parameters.Add(Request.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")

        'DisplaySettings
        parameters.Add(Request.DisplaySettings, "DisplaySettings")
        parameters.Add(Request.IsDisplaySettingsInherited, "IsDisplaySettingsInherited")
        parameters.Add(Request.DisplaySettingsInheritedFrom, "DisplaySettingsInheritedFrom")

        ' The follow-up steps run only when the overload returns False.
        If Not AddContentFolderv2_0(parameters) Then

            'If "Don't Inherit" then we call DisableItemInheritance.
            If (Request.Inherited = False) Then
                Dim nv As Collection = New Collection()
                ' Reading FolderID from the collection throws if the key is missing, as Collection
                ' lookups by key do.
                nv.Add(parameters("FolderID"), "ItemID")
                nv.Add("folder", "RequestType")
                DisableItemInheritancev2_0(nv)
            End If

            'Pass back the folder id.
            Request.Id = parameters("FolderID")

        End If
    End Function

End Class
