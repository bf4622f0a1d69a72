' Creates a new content folder, which may be a discussion board or a forum, from a keyed
' Collection of settings, then writes the new FolderID back into that same Collection. The parent
' folder's record is read first to work out the template type and to resolve every inheritance
' source: XML configuration, sitemap path, metadata, taxonomy and flags. The folder row is
' inserted hidden. Template, folder XML, board or forum record, subscriptions, custom fields and
' sitemap path are attached after it, in that order. File-system folders are created last, and if
' that step fails the new folder is deleted and an exception is raised.
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.WebControls
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content.EkContentProvider
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.BusinessObjectsConfiguration
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Library
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports SystemWeb = System.Web
Imports SystemWebUI = System.Web.UI
Imports SystemWebUIWebControls = System.Web.UI.WebControls
Imports SystemWebMail = System.Web.Mail
Imports SystemIOFile = System.IO.File
Imports SystemConfiguration = System.Configuration.ConfigurationManager
Imports CMSWcfConstants = Jallavik.Cms.Instrumentation.CMSWcfConstants
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.WorkContext


Partial Public Class EkContent
    Implements DataIO.IPermission

    ''' <summary>
    ''' FolderObj is passed ByRef and is updated in place. TemplateType is added if absent,
    ''' TemplateSubType is forced to 7, TemplateFileName is trimmed, and FolderID is set to the new
    ''' folder's id, so callers can read the id back from it. The return value is False whenever the
    ''' method completes; every failure surfaces as an exception passed to
    ''' EkException.ThrowException.
    ''' </summary>
    Private Function AddContentFolderForumBoard(ByRef FolderObj As Collection) As Boolean

        ' Holds the parent's child-folder lookup first, then the parent's folder info, then the
        ' new folder's insert data and FolderID. Near the end it may hold the rollback lookup.
        Dim addedFolder As New Collection
        ' Collects the template row ("type", "SubType", "TemplateFileName") and is later replaced
        ' by the looked-up template record that is linked to the folder.
        Dim addTemplate As New Collection
        Dim eventObj As New Collection
        Dim contentEventObj As New Collection
        Dim folderdataRw As Jallavik.Cms.DataIO.EkContentRW
        Dim i As Int32
        Dim parentId As Long
        Dim tempLib As EkLibrary
        Dim strSubFolders As String
        Dim strfoldername As String
        Dim SubFolders As New Collection
        Dim moreSubFolder As Boolean
        ' Loop bound and counter for the numbered LoadBalanceImagePath_n and LoadBalanceFilePath_n
        ' keys. The counter is shared by both loops.
        Dim intLoadBalanceFolders, imagefoldercount As Long
        Dim assignDefaultField As Boolean = False
        Dim boardFolderXmlList As Collection
        Dim folderXML As String
        Dim arrayXML As Array
        Dim strxml As String
        Dim sitemappathToInherit As Long
        Dim sitemappathInheritFlag As Long
        Dim xmlinheritFrom As Long
        Dim INHERITFROM As Long

        ' For Discussion Boards
        Dim boardCategories As String = ""
        Dim boardCategoriesArray As Array
        Dim IsDiscussionBoard As Boolean = False

        ' For Discussion Forum
        Dim IsDiscussionForum As Boolean = False

        '---------------------
        '*** METADATA
        Dim METADATA_InheritMetadata As Long = 0
        Dim METADATA_InheritFrom As Long = 0

        Dim TAXONOMY_InheritTaxonomy As Boolean = False
        Dim TAXONOMY_InheritTaxonomyFrom As Long = 0
        Dim TAXONOMY_CategoryRequired As Boolean = False
        Dim TAXONOMY_TaxonomyList As Object = Nothing

        Dim FLAG_InheritFlag As Boolean = False
        Dim FLAG_InheritFlagFrom As Long = 0
        Dim FLAG_FlagList As String = String.Empty
        Dim FLAG_DefaultFlagId As Long = 0

        Dim Folder As New FolderData

        ' 0, 1 or 2, derived from a "_g" or "_u" suffix on the parent or grandparent folder name.
        Dim templateFolderType As Int16 = 0
        Dim templateSubType As Int16 = 0

        Dim imagePath As String
        Dim absFilePath As String
        Dim pathInfo As Long
        Dim tempPath As String
        Try
            '' Fetching folder type which is added to teh parent directory for assigning template  directory type ...
            pathInfo = FolderObj("ParentID")
            ' The parent id here is read without conversion and reused later as the base for the
            ' file-system path.
            GetFolderType(pathInfo)

            tempPath = ReadFolder(pathInfo).Name


            ''Fetching folder type to be assigned to the new folder ...
            If (tempPath.EndsWith("_g")) Then
                ' Example: a parent named "photos_g" gives 2, and "members_u" gives 1. A parent
                ' named "docs" falls through to its own parent's name.
                templateFolderType = 2
            ElseIf (tempPath.EndsWith("_u")) Then
                templateFolderType = 1
            Else
                ''Fetching the path of the folders above the current folder path
                parentId = GetParentIdByFolderId(pathInfo)
                ''Fetching the foldername corresponding to the aboce path id
                tempPath = ReadFolder(parentId).Name
                ' The grandparent check is the last level examined. Ancestors above it never
                ' influence the type, so both names lacking a suffix give 0.
                If (tempPath.EndsWith("_g")) Then
                    templateFolderType = 2
                ElseIf (tempPath.EndsWith("_u")) Then
                    templateFolderType = 1
                Else
                    templateFolderType = 0
                End If
            End If

            ' A caller-supplied TemplateType is kept in FolderObj. addTemplate, however, always
            ' gets the computed value, so the two can differ when the caller passed one.
            If (Not (EkFunctions.DoesKeyExist(FolderObj, "TemplateType"))) Then
                FolderObj.Add(templateFolderType, "TemplateType")
            End If
            addTemplate.Add(templateFolderType, "type")


            ' Set template subtype
            templateSubType = 7 ' For folder 

            ' 7 is the folder subtype used in the template row and in the later template lookup.
            addTemplate.Add(templateSubType, "SubType")

            ' A VB Collection cannot overwrite a key, so an existing TemplateSubType is removed
            ' and re-added to force the value 7.
            If (Not (EkFunctions.DoesKeyExist(FolderObj, "TemplateSubType"))) Then
                FolderObj.Add(templateSubType, "TemplateSubType")
            Else
                FolderObj.Remove("TemplateSubType")
                FolderObj.Add(templateSubType, "TemplateSubType")
            End If
            ' Apostrophes become underscores, so "Bob's" is stored as "Bob_s". This sanitized name
            ' is used for the duplicate check, the insert and the file-system path.
            strfoldername = FolderObj("FolderName").ToString.Replace("'", "_")

            folderdataRw = New DataIO.EkContentRW(m_RequestInfo)
            addedFolder = folderdataRw.GetChildContentFolderByNamev2_0(CLng(FolderObj("ParentID")), strfoldername)
            ' Any child of the same parent with the sanitized name aborts the call before anything
            ' is written.
            If addedFolder.Count <> 0 Then
                Throw New Exception(GetMessage("com: subfolder already exists"))
            End If
            ' Get inheritance info
            addedFolder = folderdataRw.GetFolderInfov2_0(CLng(FolderObj("ParentID")), True, True, False)
            ' Set Folder info
            If (addedFolder("Inherited")) Then
                ' Inheritance points to the original source, not to an intermediate folder.
                ' Example: if parent 10 itself inherits from 4, the new folder records 4; if
                ' parent 10 does not inherit, it records 10.
                INHERITFROM = addedFolder("InheritedFrom")
            Else
                INHERITFROM = FolderObj("ParentID")
            End If
            'XML Configuration Inheritance 
            If (FolderObj("XmlInherited")) Then
                If (addedFolder("XmlInherited")) Then
                    xmlinheritFrom = addedFolder("XmlInheritedFrom")
                Else
                    xmlinheritFrom = FolderObj("ParentID")
                End If
            Else
                xmlinheritFrom = 0
            End If

            ''SitemapPath Inheritance 
            If (EkFunctions.DoesKeyExist(FolderObj, "SitemapPathInherit")) Then
                If (FolderObj("SitemapPathInherit")) Then
                    sitemappathInheritFlag = 1
                    If (addedFolder("InheritSitemap") = 1) Then
                        sitemappathToInherit = addedFolder("InheritSitemapFrom")
                    Else
                        sitemappathToInherit = FolderObj("ParentID")
                    End If
                Else
                    sitemappathInheritFlag = 0
                    sitemappathToInherit = 0
                End If
            Else
                ' With no SitemapPathInherit key the flag defaults to 1 but the source stays 0,
                ' unlike the explicit-True branch, which resolves a source id.
                sitemappathInheritFlag = 1
                sitemappathToInherit = 0
            End If

            '*******************************************
            '************** METADATA ******************
            If (EkFunctions.DoesKeyExist(FolderObj, "InheritMetadata")) Then
                If (FolderObj("InheritMetadata") = 1) Then
                    METADATA_InheritMetadata = 1
                    If (addedFolder("InheritMetadata") = 1) Then
                        METADATA_InheritFrom = addedFolder("InheritMetadataFrom")
                    Else
                        METADATA_InheritFrom = FolderObj("ParentID")
                    End If
                Else
                    METADATA_InheritMetadata = 0
                    METADATA_InheritFrom = 0
                End If
            Else
                ' With no InheritMetadata key, metadata is inherited and the parent's own
                ' InheritMetadataFrom is copied as the source as it stands.
                METADATA_InheritMetadata = 1
                METADATA_InheritFrom = addedFolder("InheritMetadataFrom")
            End If

            '''''''''TAXONOMY 
            If (EkFunctions.DoesKeyExist(FolderObj, "InheritTaxonomy")) Then
                If (Convert.ToBoolean(FolderObj("InheritTaxonomy"))) Then
                    TAXONOMY_InheritTaxonomy = True
                    If (addedFolder("InheritTaxonomy") = 1) Then
                        TAXONOMY_InheritTaxonomyFrom = addedFolder("InheritTaxonomyFrom")
                    Else
                        TAXONOMY_InheritTaxonomyFrom = FolderObj("ParentID")
                    End If
                    TAXONOMY_TaxonomyList = addedFolder("TaxonomyList")
                Else
                    TAXONOMY_TaxonomyList = FolderObj("TaxonomyList")
                    TAXONOMY_InheritTaxonomy = False
                    TAXONOMY_InheritTaxonomyFrom = 0
                End If
                ' CategoryRequired is read only when the caller sent InheritTaxonomy. In the
                ' default branch it stays False.
                TAXONOMY_CategoryRequired = FolderObj("CategoryRequired")

            Else
                ' With no InheritTaxonomy key, the folder inherits and takes both the source and
                ' the taxonomy list from the parent's record.
                TAXONOMY_InheritTaxonomy = True
                TAXONOMY_InheritTaxonomyFrom = addedFolder("InheritTaxonomyFrom")
                TAXONOMY_TaxonomyList = addedFolder("TaxonomyList")
            End If

            '*********** FLAG INfO
            If (EkFunctions.DoesKeyExist(FolderObj, "InheritFlag")) Then
                If (FolderObj("InheritFlag")) Then
                    FLAG_InheritFlag = True
                    If (addedFolder("InheritFlag")) Then
                        FLAG_InheritFlagFrom = addedFolder("InheritFlagFrom")
                    Else
                        FLAG_InheritFlagFrom = FolderObj("ParentID")
                    End If
                Else
                    ' When flags are not inherited, the caller's FlagList must be present, because
                    ' it is read without a key check.
                    FLAG_FlagList = FolderObj("FlagList")
                    FLAG_InheritFlag = False
                    FLAG_InheritFlagFrom = 0
                End If
                If (EkFunctions.DoesKeyExist(FolderObj, "DefaultFlagId")) Then
                    FLAG_DefaultFlagId = FolderObj("DefaultFlagId")
                End If
            Else
                ' With no InheritFlag key, inheritance is off, yet the parent's FlagList,
                ' InheritFlagFrom and DefaultFlagId are copied when present.
                FLAG_InheritFlag = False
                If EkFunctions.DoesKeyExist(addedFolder, "FlagList") Then
                    FLAG_FlagList = addedFolder("FlagList")
                End If
                If EkFunctions.DoesKeyExist(addedFolder, "InheritFlagFrom") Then
                    FLAG_InheritFlagFrom = addedFolder("InheritFlagFrom")
                End If
                If EkFunctions.DoesKeyExist(addedFolder, "DefaultFlagId") Then
                    FLAG_DefaultFlagId = addedFolder("DefaultFlagId")
                End If
            End If

            '************* End of META INFO

            ' Add Folder

            addedFolder = Nothing
            ' The parent info is discarded here, so every inheritance value must already have been
            ' captured in the locals above.
            addedFolder = New Collection

            ' IsDiscussionBoard is checked before IsDiscussionForum. A folder that is neither
            ' gets the plain folder type.
            If (EkFunctions.DoesKeyExist(FolderObj, "IsDiscussionBoard")) Then
                IsDiscussionBoard = FolderObj("IsDiscussionBoard")
            End If
            If (EkFunctions.DoesKeyExist(FolderObj, "IsDiscussionForum")) Then
                IsDiscussionForum = FolderObj("IsDiscussionForum")
            End If
            ' When both flags are True, the board type is chosen and no forum record is created
            ' later.
            If IsDiscussionBoard = True Then
                addedFolder.Add("discussionboard", "FolderType")
            ElseIf IsDiscussionForum = True Then
                addedFolder.Add("discussionforum", "FolderType")
            Else
                addedFolder.Add("folder", "FolderType")
            End If

            addedFolder.Add(strfoldername, "FolderName")

            If (EkFunctions.DoesKeyExist(FolderObj, "FolderDescription")) Then
                addedFolder.Add(CStr(FolderObj("FolderDescription")), "FolderDescription")
            Else
                addedFolder.Add("", "FolderDescription")
            End If
            addedFolder.Add(CStr(FolderObj("StyleSheet")), "StyleSheet")
            addedFolder.Add(CLng(FolderObj("ParentID")), "ParentID")
            addedFolder.Add(INHERITFROM, "InheritedFrom")
            ' CLng(True) is -1 in VB, so a Boolean True is normalized to 1 before storage. Other
            ' values are stored as converted.
            If (CLng(FolderObj("XmlInherited")) = -1) Then
                addedFolder.Add(1, "XmlInherited")
            Else
                addedFolder.Add(CLng(FolderObj("XmlInherited")), "XmlInherited")
            End If
            addedFolder.Add(xmlinheritFrom, "XmlInheritedFrom")
            addedFolder.Add(sitemappathInheritFlag, "SitemapPathInherit")
            addedFolder.Add(sitemappathToInherit, "SitemapPathInheritFrom")
            addedFolder.Add(FolderObj("PublishPdfActive"), "PublishPdfActive")
            If (EkFunctions.DoesKeyExist(FolderObj, "PublishHtmlActive")) Then
                addedFolder.Add(FolderObj("PublishHtmlActive"), "PublishHtmlActive")
            End If
            ' Staging and production domains are stored only when IsDomainFolder is True, but the
            ' IsDomainFolder value itself is stored whenever the key exists.
            If (EkFunctions.DoesKeyExist(FolderObj, "IsDomainFolder")) Then
                If (FolderObj("IsDomainFolder")) Then
                    addedFolder.Add(FolderObj("DomainStaging"), "DomainStaging")
                    addedFolder.Add(FolderObj("DomainProduction"), "DomainProduction")
                End If
                addedFolder.Add(FolderObj("IsDomainFolder"), "IsDomainFolder")
            End If
            ' First the folder is created inactivated
            addedFolder.Add(0, "IsHidden")

            '******************** ADD META INFO******************
            addedFolder.Add(METADATA_InheritMetadata, "InheritMetadata")
            addedFolder.Add(METADATA_InheritFrom, "InheritMetadataFrom")

            addedFolder.Add(TAXONOMY_InheritTaxonomy, "InheritTaxonomy")
            addedFolder.Add(TAXONOMY_InheritTaxonomyFrom, "InheritTaxonomyFrom")
            addedFolder.Add(TAXONOMY_CategoryRequired, "CategoryRequired")
            addedFolder.Add(TAXONOMY_TaxonomyList, "TaxonomyList")
            addedFolder.Add(FLAG_InheritFlag, "InheritFlag")
            addedFolder.Add(FLAG_InheritFlagFrom, "InheritFlagFrom")
            addedFolder.Add(FLAG_FlagList, "FlagList")
            addedFolder.Add(FLAG_DefaultFlagId, "DefaultFlagId")

            ' End of the meta info
            ' Add it
            folderdataRw.AddContentFolderv2_0(addedFolder)
            ' Get the ID
            If (Not EkFunctions.DoesKeyExist(addedFolder, "FolderID")) OrElse (EkFunctions.DoesKeyExist(addedFolder, "FolderID") AndAlso addedFolder("FolderID") = 0) Then
                Throw New Exception(GetMessage("com: while adding folder"))
            End If
            ' FolderObj may already carry a FolderID key, so it is removed before the new id is
            ' added.
            If (EkFunctions.DoesKeyExist(FolderObj, "FolderID")) Then 'remove existing key
                FolderObj.Remove("FolderID")
            End If
            FolderObj.Add(addedFolder("FolderID"), "FolderID")


            ' Stays True when no template file is given, so the new folder inherits its template;
            ' it becomes False once a template is linked explicitly.
            Dim UpdateTemplateInherit As Boolean = True ' For inheriting template


            If (CStr(FolderObj("TemplateFileName")) <> "") Then
                UpdateTemplateInherit = False
                Dim tempTemplate As String
                tempTemplate = FolderObj("TemplateFileName")
                ' Anything from the first "(" onward is dropped and surrounding spaces trimmed.
                ' For example, "main.aspx (default)" becomes "main.aspx".
                tempTemplate = tempTemplate.Split("(")(0).Trim(" ")

                FolderObj.Remove("TemplateFileName")
                FolderObj.Add(tempTemplate, "TemplateFileName")
                ' Add the template setting to template table
                addTemplate.Add(CStr(FolderObj("TemplateFileName")), "TemplateFileName")
                ' The template row is added first, then looked up again by name to get the stored
                ' record that is linked to the folder.
                Me.AddTemplatev2_0(addTemplate)
                addTemplate = Nothing
                addTemplate = New Collection

                ' The three-argument lookup uses FolderObj's TemplateType and TemplateSubType,
                ' which by this point were ensured above. The single-type lookup with 0 is the
                ' other path.
                If EkFunctions.DoesKeyExist(FolderObj, "TemplateSubType") AndAlso EkFunctions.DoesKeyExist(FolderObj, "TemplateType") Then
                    addTemplate = folderdataRw.GetTemplateByNamev2_01(FolderObj("TemplateFileName"), FolderObj("TemplateType"), FolderObj("TemplateSubType"))
                Else
                    addTemplate = folderdataRw.GetTemplateByNamev2_0(FolderObj("TemplateFileName"), 0)
                End If


                ' An empty lookup result aborts after the folder row has been inserted.
                If (addTemplate.Count = 0) Then
                    Throw New Exception(GetMessage("com: template cannot be added"))
                End If
                addTemplate.Add(addedFolder("FolderID"), "FolderID")
                folderdataRw.LinkTemplateToFolderv2_0(addTemplate)
            End If


            ' Runs whether or not a template was linked, and records the inherit flag chosen
            ' above.
            folderdataRw.UpdateTemplateInheritance(addedFolder("FolderID"), UpdateTemplateInherit) ' Update inherit flag

            ' Update folder xml
            If (Not CBool(FolderObj("XmlInherited"))) Then
                boardFolderXmlList = New Collection
                If (Not IsNothing(FolderObj("XmlConfiguration"))) Then
                    folderXML = FolderObj("XmlConfiguration").ToString()
                    arrayXML = folderXML.Split(",")
                    For Each strxml In arrayXML
                        boardFolderXmlList.Add(strxml)
                    Next
                    ' The comma list becomes a 1-based Collection, and its first entry is passed
                    ' separately. Example: "5,7,9" passes "5" plus the list "5","7","9".
                    UpdateFolderXmlList(addedFolder("FolderID"), boardFolderXmlList(1), boardFolderXmlList)
                End If

            End If

            If IsDiscussionBoard = True Then
                ' Create Discussion Board object
                Dim board As Jallavik.Cms.DiscussionBoard

                board = New Jallavik.Cms.DiscussionBoard
                board.Id = addedFolder("FolderID")
                ' CommentModerate and CommentRequire are read without key checks, so board
                ' requests must supply them.
                board.ModerateComments = FolderObj("CommentModerate")

                board.RequireAuthentication = FolderObj("CommentRequire")
                If (EkFunctions.DoesKeyExist(FolderObj, "Terms")) Then
                    board.TermsAndConditions = FolderObj("Terms")
                Else
                    board.TermsAndConditions = ""
                End If
                If FolderObj("DiscussionBoardCategories") <> "" Then
                    boardCategories = FolderObj("DiscussionBoardCategories").ToString()
                    ' One trailing semicolon is dropped before splitting, so "General;Help;"
                    ' yields the two categories "General" and "Help" rather than an empty third
                    ' one.
                    If (FolderObj("DiscussionBoardCategories").ToString().EndsWith(";")) Then
                        boardCategories = boardCategories.Remove(boardCategories.Length - 1, 1)
                    End If
                    boardCategoriesArray = Split(boardCategories, ";")
                    board.Categories = Array.CreateInstance(GetType(Jallavik.Cms.DiscussionCategory), boardCategoriesArray.Length)
                    For i = 0 To boardCategoriesArray.Length - 1
                        board.Categories(i) = New Jallavik.Cms.DiscussionCategory
                        board.Categories(i).BoardID = addedFolder("FolderID")
                        board.Categories(i).Name = boardCategoriesArray(i)
                    Next
                Else
                    ' An empty category string still gives the board a zero-length array rather
                    ' than Nothing.
                    board.Categories = Array.CreateInstance(GetType(Jallavik.Cms.DiscussionCategory), 0)
                End If

                ' Every new board gets these fixed attachment extensions, HTML tag list and
                ' maximum file size. None of them is read from FolderObj.
                board.AcceptedExtensions = "bmp,conf,doc,gif,jpe,jpg,jpeg,png"
                board.AcceptedHTML = "br,hr,b,i,u,a,div,ol,ul,li,blockquote,img,span,p,em,strong,font,pre,h1,h2,h3,h4,h5,h6,address"
                board.MaxFileSize = 200000

                folderdataRw.AddDiscussionBoard(board)
                Dim board1 As New Collection

                ' The board folder's inheritance is then disabled with Override set, after which
                ' its approvals and invalid permissions are cleared.
                board1.Add(addedFolder("FolderID"), "ItemID")
                board1.Add("folder", "RequestType")
                board1.Add(True, "Override")
                Me.DisableItemInheritancev2_0(board1)

                folderdataRw.ClearApprovalsForBoard(addedFolder("folderid"))

                folderdataRw.ClearInvalidPermissionsForBoard(addedFolder("folderid"))


            ElseIf IsDiscussionForum = True Then
                ' Create forum object
                Dim forum As Jallavik.Cms.DiscussionForum

                forum = New Jallavik.Cms.DiscussionForum
                forum.Id = addedFolder("FolderID")
                forum.ModerateComments = FolderObj("CommentModerate")
                ' CommentModerate, LockForum and CategoryID are read without key checks, so forum
                ' requests must supply them.
                forum.LockForum = FolderObj("LockForum")
                'Sort order value is set here
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(FolderObj("SortOrder")) AndAlso (FolderObj("SortOrder") > 0)) Then
                    forum.SetSortOrder(Convert.ToInt32(FolderObj("SortOrder")))

                Else
                    forum.SetSortOrder(1)
                End If

                forum.CategoryID = FolderObj("CategoryID")

                ' Adding the Forum object to the data base
                folderdataRw.AddDiscussionForum(forum)
            End If

            ' Creating subscriptions if any
            If (EkFunctions.DoesKeyExist(FolderObj, "SubscriptionProperties") AndAlso (Not (FolderObj("SubscriptionProperties") Is Nothing))) Then
                Dim SubscriptionProperties As New SubscriptionPropertiesData
                SubscriptionProperties = FolderObj("SubscriptionProperties")
                ' Subscription properties and the optional Subscriptions list are written only
                ' when BreakInheritance is set. Otherwise the folder keeps its inherited
                ' subscriptions.
                If (SubscriptionProperties.BreakInheritance) Then
                    Me.UpdateSubscriptionPropertiesForFolder(addedFolder("FolderID"), SubscriptionProperties)

                    If (EkFunctions.DoesKeyExist(FolderObj, "Subscriptions")) Then
                        Me.UpdateSubscriptionsForFolder(addedFolder("FolderID"), FolderObj("Subscriptions"))
                    End If
                End If
            End If

            ' Custom fields are processed only when both keys exist and ValidateMetaInheritance
            ' accepts the break-inherit value. The other branch runs only when metadata is not
            ' inherited and assignDefaultField is set.
            If (EkFunctions.DoesKeyExist(FolderObj, "folder_cfld_assignments") _
                AndAlso EkFunctions.DoesKeyExist(FolderObj, "break_inherit_button") AndAlso _
                Me.ValidateMetaInheritance(FolderObj("break_inherit_button"))) Then
                ' Process meta fields as XML
                Me.ProcessCustomFields(CType(addedFolder("folderid"), Long), CType(FolderObj("break_inherit_button"), String), CType(FolderObj("folder_cfld_assignments"), String), CType(FolderObj("ParentID"), Long), False)
            Else
                If (METADATA_InheritMetadata = 0) And assignDefaultField Then
                    Dim data As New Collection
                    data.Add(addedFolder("FolderID"), "FolderID")
                    ' CustomFieldID -1 is assigned as not required, in the request's content
                    ' language.
                    data.Add(-1, "CustomFieldID")
                    data.Add(1, "Assigned")
                    data.Add(0, "Required")
                    folderdataRw.AssignFieldToFolder(data, m_RequestInfo.ContentLanguage)

                    data = Nothing
                End If
            End If

            ' A sitemap path is stored only when the caller supplied one.
            If (EkFunctions.DoesKeyExist(FolderObj, "SitemapPath")) Then
                Me.AddFolderSitemapPath(addedFolder("folderid"), FolderObj("SitemapPath"))
            End If

            '**** Create folders on file system
            tempLib = New EkLibrary(m_RequestInfo)
            ' File-system folders are skipped for calls that carry a "viaAPI" key or when the
            ' library reports no file-system folder support.
            If (tempLib.IsFileSyetemFolderSupported() And Not EkFunctions.DoesKeyExist(FolderObj, "viaAPI")) Then

                Dim strFolderPath As String = Me.GetFolderPath(pathInfo)
                ' GetFolderPath returns "\" for a root-level parent. That case avoids a doubled
                ' separator, giving "\Name" instead of "\\Name".
                If strFolderPath <> "\" Then
                    strSubFolders = strFolderPath + "\" + strfoldername
                Else
                    strSubFolders = strFolderPath + strfoldername
                End If

                ' After HTML decoding, spaces become underscores and dots are removed. For
                ' example, "My Docs.v2" becomes "My_Docsv2".
                strSubFolders = EkFunctions.HtmlDecode(strSubFolders)
                strSubFolders = Replace(strSubFolders, " ", "_")
                strSubFolders = Replace(strSubFolders, ".", "")
                SubFolders.Add(strSubFolders, "SubFolder")
                SubFolders.Add(strfoldername, "FolderName")
                SubFolders.Add(addedFolder("FolderID"), "FolderID")
                SubFolders.Add(FolderObj("ParentID"), "ParentID")
                SubFolders.Add(CStr(FolderObj("AbsImageDirectory")), "AbsImageDirectory")
                SubFolders.Add(CStr(FolderObj("AbsFileDirectory")), "AbsFileDirectory")

                ' A True result from these library calls signals failure. Load-balance folders are
                ' attempted only when the main folders succeeded and both count keys are present.
                moreSubFolder = tempLib.CreateFSlibFolders(SubFolders)
                If (Not moreSubFolder) AndAlso (EkFunctions.DoesKeyExist(FolderObj, "LoadBalanceImageCount")) AndAlso (EkFunctions.DoesKeyExist(FolderObj, "LoadBalanceFileCount")) Then
                    intLoadBalanceFolders = CType(FolderObj("LoadBalanceImageCount"), Long)
                    If (intLoadBalanceFolders <> 0) Then
                        ' Reads LoadBalanceImagePath_1 through LoadBalanceImagePath_n and stops at
                        ' the first path that reports failure.
                        For imagefoldercount = 1 To intLoadBalanceFolders
                            imagePath = "LoadBalanceImagePath_" & imagefoldercount
                            imagePath = CType(FolderObj(imagePath), String)
                            moreSubFolder = tempLib.CreateLoadBalancefolders(imagePath, strSubFolders)
                            If (moreSubFolder) Then
                                Exit For
                            End If
                        Next
                    End If
                    intLoadBalanceFolders = CType(FolderObj("LoadBalanceFileCount"), Long)
                    If (intLoadBalanceFolders <> 0) Then
                        ' Same scheme for LoadBalanceFilePath_n. The result of this loop is what
                        ' decides the rollback below when it runs.
                        For imagefoldercount = 1 To intLoadBalanceFolders
                            absFilePath = "LoadBalanceFilePath_" & imagefoldercount
                            absFilePath = CType(FolderObj(absFilePath), String)
                            moreSubFolder = tempLib.CreateLoadBalancefolders(absFilePath, strSubFolders)
                            If (moreSubFolder) Then
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' Rollback: the new folder is found again by parent and sanitized name and
                ' deleted, and then the message is thrown. The catch block passes it on.
                If (moreSubFolder) Then
                    addedFolder = Nothing
                    absFilePath = "An error occurred will trying to create the subfolders on the file system. The most common source of the error is that the IIS user does not have read/write access to that part of the file system. The operation is canceled."
                    addedFolder = folderdataRw.GetChildContentFolderByNamev2_0(FolderObj("ParentID"), strfoldername)
                    moreSubFolder = Me.DeleteContentFolderv2_0(addedFolder)

                    Throw New Exception(absFilePath)
                End If
            End If

            ' Reached only when no step threw, so False is what callers see for a completed
            ' creation.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs on success and failure alike, dropping the helper and Collection references.
            tempLib = Nothing
            addedFolder = Nothing
            addTemplate = Nothing
            folderdataRw = Nothing
        End Try
    End Function

End Class
