' Saves, shows and deletes content records held as VB Collections keyed by field name. Saving
' builds one such collection from the edit data and the stored published copy. It then checks the
' caller's Edit right, writes through pSaveContent and, when a "Taxonomy" entry is present, files
' the item under those taxonomies. Showing and CheckContentRules run the same chain of rules in
' the same order: publish state, approval preview, go-live, end date and private content. Each
' swaps in another copy of the record or blanks it when a rule fails. Both change
' m_RequestInfo.ContentLanguage while they work and put it back afterwards.
Partial Public Class EkContent
	Implements DataIO.IPermission

    ''' <summary>
    ''' Builds the field collection that the Collection overload expects, so a typed edit can be
    ''' saved. Fields the editor controls come from contentEditData, and the rest come from the
    ''' published copy read first, so the save does not blank stored values the form does not carry.
    ''' </summary>
    Public Function SaveContentv2_0(ByVal contentEditData As ContentEditData) As Boolean
        Dim cContent As New Collection
        Try
            ' get the content to get other values that are not in contentEditData
            Dim contentToUpdate As ContentData = GetContentById(contentEditData.Id, ContentResultType.Published)
            ' add values from contentEditData
            cContent.Add(contentEditData.StyleSheet, "StyleSheet")
            ' Keys such as "ContentTeaser", "ContentHtml", "ContentTitle" and "ContentID" are the
            ' names the save path looks up, for example ContentID in the overload below, so a
            ' misspelt key either throws on lookup or is silently missed.
            cContent.Add(contentEditData.Teaser, "ContentTeaser")
            cContent.Add(contentEditData.AssetData, "AssetData")
            cContent.Add(contentEditData.Comment, "Comment")
            cContent.Add(contentEditData.GoLive, "GoLive")
            cContent.Add(contentEditData.Html, "ContentHtml")
            cContent.Add(contentEditData.LastEditDate, "LastEditDate")
            cContent.Add(contentEditData.EndDate, "EndDate")
            cContent.Add(contentEditData.EndDateAction, "EndDateAction")
            ' The search text is filled from the same Html as ContentHtml, so the indexed text
            ' always matches the saved body.
            cContent.Add(contentEditData.Html, "SearchText")
            cContent.Add(contentEditData.Title, "ContentTitle")
            cContent.Add(contentEditData.Image, "Image")
            cContent.Add(contentEditData.ImageThumbnail, "ImageThumbnail")
            ' MediaAsset is True only for the exact Flash MIME type string; any other type,
            ' including an empty one, gives False.
            If contentEditData.AssetData.MimeType = "application/x-shockwave-flash" Then
                cContent.Add(True, "MediaAsset") ' assetManagement
            Else
                cContent.Add(False, "MediaAsset")
            End If
            ' Asset rows are added only for asset content types. AssetFilename joins title and
            ' extension, so the title "Report" with the extension "pdf" gives "Report.pdf".
            If Common.EkConstants.IsAssetContentType(contentEditData.Type, True) Then
                cContent.Add(contentEditData.AssetData.Id, "AssetID")
                cContent.Add(contentEditData.AssetData.Version, "AssetVersion")
                cContent.Add(contentEditData.AssetData.MimeType, "MimeType")
                cContent.Add(contentEditData.AssetData.FileExtension, "FileExtension")
                cContent.Add(String.Concat(contentEditData.Title, ".", contentEditData.AssetData.FileExtension), "AssetFilename")
            End If
            ' add values from contentToUpdate
            cContent.Add(contentToUpdate.AssetData.MimeName, "MimeName")
            ' From here on, values come from the stored published copy, along with the MimeName
            ' row just above, except ContentType below.
            cContent.Add(contentToUpdate.AssetData.ImageUrl, "ImageUrl")
            cContent.Add(contentToUpdate.MediaText, "MediaText")
            cContent.Add(contentToUpdate.Approver, "Approver")
            cContent.Add(contentToUpdate.ApprovalMethod, "ApprovalMethod")
            ' ContentType comes from the edit data's ContType, while the separate "Type" row
            ' further down keeps the stored value.
            cContent.Add(contentEditData.ContType, "ContentType")
            cContent.Add(contentToUpdate.DateCreated, "DateCreated")
            cContent.Add(contentToUpdate.DisplayDateCreated, "DisplayDateCreated")
            cContent.Add(contentToUpdate.DisplayEndDate, "DisplayEndDate")
            cContent.Add(contentToUpdate.DisplayGoLive, "DisplayGoLive")
            cContent.Add(contentToUpdate.DisplayLastEditDate, "DisplayLastEditDate")
            cContent.Add(contentToUpdate.EditorFirstName, "EditorFirstName")
            cContent.Add(contentToUpdate.EditorLastName, "EditorLastName")
            cContent.Add(contentToUpdate.EditorUserNames, "EditorUserNames")
            cContent.Add(contentToUpdate.FolderId, "FolderId")
            cContent.Add(contentToUpdate.FolderName, "FolderName")
            cContent.Add(contentToUpdate.HistoryId, "HistoryId")
            cContent.Add(contentToUpdate.HyperLink, "HyperLink")
            ' ContentID is taken from the stored copy, and the Collection overload uses it for the
            ' Edit permission check.
            cContent.Add(contentToUpdate.Id, "ContentID")
            cContent.Add(contentToUpdate.InheritedFrom, "InheritedFrom")
            cContent.Add(contentToUpdate.IsInherited, "IsInherited")
            cContent.Add(contentToUpdate.IsMetaComplete, "IsMetaComplete")
            cContent.Add(contentToUpdate.IsPrivate, "IsPrivate")
            cContent.Add(contentToUpdate.IsPublished, "IsPublished")
            cContent.Add(contentToUpdate.IsSearchable, "IsSearchable")
            cContent.Add(contentToUpdate.IsXmlInherited, "IsXmlInherited")
            cContent.Add(contentToUpdate.LanguageDescription, "LanguageDescription")
            ' The stored language is saved under "ContentLanguage", which the overload passes on
            ' as the taxonomy language.
            cContent.Add(contentToUpdate.LanguageId, "ContentLanguage")
            cContent.Add(contentToUpdate.LegacyData, "LegacyData")
            cContent.Add(contentToUpdate.MetaData, "MetaData")
            cContent.Add(contentToUpdate.Path, "Path")
            cContent.Add(contentToUpdate.Permissions, "Permissions")
            cContent.Add(contentToUpdate.Quicklink, "Quicklink")
            cContent.Add(contentToUpdate.Status, "ContentStatus")
            cContent.Add(contentToUpdate.TemplateConfiguration, "TemplateConfiguration")
            cContent.Add(contentToUpdate.Type, "Type")
            cContent.Add(contentToUpdate.Updates, "Updates")
            cContent.Add(contentToUpdate.XmlConfiguration, "XmlConfiguration")
            cContent.Add(contentToUpdate.XmlInheritedFrom, "XmlInheritedFrom")
            ' The FileChanged entry exists only when the file did not change. When it did change,
            ' the key is simply absent rather than set to "True".
            If contentEditData.FileChanged = False Then
                cContent.Add("False", "FileChanged")
            End If
            ' This overload never adds a "Taxonomy" key, so the taxonomy step in the Collection
            ' overload is skipped on this path.
            Return SaveContentv2_0(cContent)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

	''' <summary>
	''' Saves a prepared field collection. It needs a "ContentID" key; a missing key makes the
	''' indexer throw before anything is written.
	''' </summary>
	Public Function SaveContentv2_0(ByVal ContObj as Collection) As Boolean
		Dim iContentId As Int64 = 0
		Try
			iContentId = Convert.ToInt64(ContObj("ContentID"))
			' The Edit right is checked before pSaveContent, so a denied caller causes no write at
			' all.
			If Not (IsAllowed(iContentId, 0, "content", "Edit", 0)) Then
				Throw New Exception(GetMessage("com: user does not have permission"))
			End If

			SaveContentv2_0 = pSaveContent(ContObj)
			' Taxonomy links are added only after the content save has returned, and only when the
			' key exists and holds a non-Nothing value.
			If Common.EkFunctions.DoesKeyExist(ContObj, "Taxonomy") = True AndAlso Not ContObj("Taxonomy") Is Nothing Then
                Dim TaxonomyContentData As New TaxonomyContentRequest
                TaxonomyContentData.ContentId = iContentId
                TaxonomyContentData.TaxonomyList = ContObj("Taxonomy")
                TaxonomyContentData.LanguageId = ContObj("ContentLanguage")
                AddTaxonomyItem(TaxonomyContentData)
            End If

		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Function

	''' <summary>
	''' Delegates to the data layer with only assetId and FileName; ContentId and FolderId are not
	''' passed on.
	''' </summary>
	Public Function UpdateDocumentMetadata(ByVal assetId As String, ByVal ContentId As Long, ByVal FolderId As Long, ByVal FileName As String) As Boolean

		Dim myValue As Boolean = False

		Try
			myValue = (New DataIO.EkContentRW(m_RequestInfo)).UpdateDocumentMetadata(assetId, FileName)

		Catch ex As Exception

			Jallavik.Cms.EkException.ThrowException(ex)

		Finally

			' The result is assigned in Finally, so it stays False unless the data-layer call
			' returned normally.
			UpdateDocumentMetadata = myValue

		End Try

	End Function

	''' <summary>
	''' Reads the "InMembership" flag from the site permission collection for id 0 and type
	''' "folder", meaning the caller's own membership state.
	''' </summary>
	Private Function IsUserInMembership() As Boolean
        Dim EkSite As New Site.EkSite(m_RequestInfo)
		IsUserInMembership = EkSite.GetPermissions(0, 0, "folder")("InMembership")
	End Function

	''' <summary>
	''' Applies the same visibility rules as ShowContent to a collection the caller already holds.
	''' It returns the collection to show, possibly replaced by an edit or live copy, or an empty
	''' collection when access is denied. Every denial is a thrown exception caught below, so the
	''' caller sees only an empty result, never an error.
	''' </summary>
	Friend Function CheckContentRules(ByVal cCont As Collection, ByVal Preview As Boolean) As Collection
		'this code checkes if user is allowed to view publish, not published or "parts published" content or pages.

		Dim myValue As Collection
		Dim userIDLocal As Long = m_RequestInfo.CallerId
		Dim readOnlyState As Long = 0
		Dim bHasAccess As Boolean = False
		Dim data As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
		' The language is saved here because the data calls below may depend on it; it is restored
		' only on the denial path.
		Dim original_languageid As Long = m_RequestInfo.ContentLanguage

		Try

			' An empty input collection leaves bHasAccess False, and the method falls straight
			' through to the final throw.
			If cCont.Count > 0 Then
				bHasAccess = True
			End If

			If bHasAccess Then
				' Unpublished content is denied outside preview.
				If Not CBool(cCont("Published")) And Not Preview Then 'check for published
					Throw New Exception
				End If
				' "Parts published" means status P, not yet published and a GoLive later than now
				' in UTC. For example, GoLive tomorrow with Preview False is denied, while the
				' same record with Preview True passes on.
				If cCont("ContentStatus") = "P" And Not CBool(cCont("Published")) And cCont("GoLive") > Date.UtcNow Then 'check for parts published
					If Not Preview Then
						Throw New Exception
					End If
				End If
			End If

			If bHasAccess Then
                ' Approved ("A") or "D" content seen in preview by a caller outside membership
                ' gets a read-only state. It is 2 when ReadOnly is allowed and the edit copy is
                ' loaded, 1 when it is not, and stays 0 for members.
                If (CStr(cCont("ContentStatus")) = "A" Or CStr(cCont("ContentStatus")) = "D") And Preview = True Then
                    If Not IsUserInMembership() Then
                        'this code enables the preview icon on list
                        If IsAllowed(cCont("ContentID"), 0, "content", "ReadOnly", 0) Then 'Do not switch to EDIT mode unless user has permission to edit it.
                            bHasAccess = False
                            cCont = data.GetContentToEdit(cCont("ContentID"))
                            If cCont.Count > 0 Then
                                bHasAccess = True
                            End If
                            readOnlyState = 2 'Prevent content from being edited
                        Else
                            readOnlyState = 1 'Prevent content from being edited
                        End If
                    End If
                End If

                If bHasAccess Then
                    ' A nonzero pCheckGoLive result swaps in the show copy of the record before
                    ' the end-date rule runs on it.
                    If pCheckGoLive(cCont("ContentStatus"), cCont("ContentID"), cCont("GoLive")) <> 0 Then
                        cCont = data.GetContentToShow(cCont("ContentID"))
                    End If
                    If cCont.Count > 0 Then
                        bHasAccess = True
                    End If
                    If bHasAccess Then
                        If pCheckEndDate_action(cCont, False) Then 'checking endDate has to be done last becoz this method can modify the cCont collection.
                            bHasAccess = False
                        End If
                    End If
                End If
			End If

			If bHasAccess Then
				' Private content starts denied. A nonzero caller is granted it when state is 2,
				' or when state is 0 and ReadOnly is allowed. State 1 always stays denied.
				If CBool(cCont("PrivateContent")) = True Then
					bHasAccess = False

                    If Not (userIDLocal = 0 Or userIDLocal.ToString.Length = 0) Then
                        'This code is changed for precedence from review and read only.
                        'This code allows for going from the Page Builder to eWebEditPro
                        If readOnlyState = 2 Then
                            bHasAccess = True
                        ElseIf readOnlyState = 0 Then
                            If IsAllowed(cCont("ContentID"), 0, "content", "ReadOnly", 0) Then
                                bHasAccess = True
                            End If
                        End If
                    End If
				End If
			End If

			' Throwing routes every denial through the Catch, so there is exactly one place that
			' builds the empty result.
			If bHasAccess = False Then
				Throw New Exception("")
			End If

			Return cCont
		Catch
            ' Restores the language and returns an empty collection. Callers should test Count
            ' rather than expect an exception.
            m_RequestInfo.ContentLanguage = original_languageid  'restore original language ID 
            cCont = New Collection
            Return cCont
		End Try
	End Function


    ''' <summary>
    ''' Same as ShowContent with the multimedia XML converted to a snippet, not kept raw.
    ''' </summary>
    Public Function ShowContentv2_0(ByVal ID As Long, ByVal Preview As Boolean, Optional ByVal Published As Boolean = False) As Common.ShowContentBlock
          Return ShowContent(ID, Preview, False, Published)
    End Function
    ''' <summary>
    ''' Loads a content item for display and applies the publish, preview, go-live, end-date and
    ''' private rules in that order. It returns a ShowContentBlock, which is either filled or reset
    ''' to neutral defaults when access is denied. An authorisation failure for Published requests
    ''' is raised to the caller, not turned into an empty block.
    ''' </summary>
    Public Function ShowContent(ByVal ID As Long, ByVal Preview As Boolean, ByVal bRetainMultimediaXml As Boolean, Optional ByVal Published As Boolean = False) As Common.ShowContentBlock

        '
        ' We assume that the passed ContentID exists and has not mistakenly been DELETED(So No Access checking is done here)
        '
        Dim cContent As New Collection
        Dim languageidLocal As Long = Me.m_RequestInfo.ContentLanguage
        Dim userIDLocal As Long = Me.m_RequestInfo.CallerId
        Dim strError As String = ""
        Dim oShowContent As New Common.ShowContentBlock
        Dim bHasAccess As Boolean = False
        Dim iReadOnly As Long = 0
        Dim bPrivateContent As Boolean = False
        Dim data As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)


        Try
            ' When the item is missing in the request language, the lookup retries once in the
            ' default language, unless the two are already the same.
            cContent = data.GetContentToShow(ID)
            If (cContent.Count = 0) Then
                If (Me.m_RequestInfo.ContentLanguage <> Me.m_RequestInfo.DefaultContentLanguage) Then
                    Me.m_RequestInfo.ContentLanguage = Me.m_RequestInfo.DefaultContentLanguage
                    cContent = data.GetContentToShow(ID)
                End If
            End If
            If cContent.Count > 0 Then
                bHasAccess = True
                ' The request language is switched to the item's own language so later data calls
                ' match it. Finally puts back the value saved at entry.
                Me.m_RequestInfo.ContentLanguage = cContent("ContentLanguage")
                ' If caller wants only published content
            End If

            If bHasAccess Then
                ' With Published True, unpublished content needs a logged-in user; otherwise the
                ' permission message is thrown to the caller.
                If Not CBool(cContent("Published")) Then
                    If (Published = True) Then
                        If (False = IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then
                            Throw New Exception(GetMessage("com: user does not have permission"))
                        End If
                    End If
                End If
                ' Not Published Content and Preview is not allowed
                If Not CBool(cContent("Published")) And Not Preview Then
                    ' Outside preview, unpublished content stays visible but loses its body, title
                    ' and XML paths, with a fixed placeholder title instead.
                    cContent.Remove("ContentHtml") ' Wipe out any content
                    cContent.Remove("ContentTitle")
                    cContent.Remove("XmlConfiguration") ' Wipe out the PHYSICAL paths
                    cContent.Add("", "ContentHtml")
                    cContent.Add("Content to be Published", "ContentTitle")
                    cContent.Add(New Collection, "XmlConfiguration")
                End If
                'if status "parts published" and go live date > now and not allowed then switch to live content
                If cContent("ContentStatus") = "P" And Not CBool(cContent("Published")) And cContent("GoLive") > Date.UtcNow Then
                    ' Unlike CheckContentRules, a parts-published item with a future GoLive is
                    ' blanked here whether or not Preview is set.
                    cContent.Remove("ContentHtml")
                    cContent.Remove("ContentTitle")
                    cContent.Remove("XmlConfiguration")
                    cContent.Add("", "ContentHtml")
                    cContent.Add("Pending Published", "ContentTitle")
                    cContent.Add(New Collection, "XmlConfiguration")
                End If
            End If ' if has access 

            If bHasAccess Then
                ' Not Published Content and Preview is not allowed
                If (CStr(cContent("ContentStatus")) = "A" Or CStr(cContent("ContentStatus")) = "D") And Preview = True Then
                    'if we process preview for approved content only
                    Dim bMemberUserInGroup As Boolean = IsUserInMembership()
                    If strError.Length > 0 Then
                        Throw New Exception(strError)
                    End If
                    'grant access to users with groupaccess and are members of group.
                    If Not bMemberUserInGroup Then
                        ' this code enables the preview icon on list
                        If IsAllowed(ID, 0, "content", "ReadOnly", 0) Then 'Do not switch to EDIT mode unless user has permission to edit it. 
                            If strError.Length > 0 Then
                                Throw New Exception(strError)
                            End If
                            ' The edit copy replaces the show copy, and iReadOnly 2 later lets a
                            ' private item through. If the edit copy is empty, access ends here.
                            bHasAccess = False
                            cContent = data.GetContentToEdit(ID)
                            If cContent.Count > 0 Then
                                bHasAccess = True
                            End If
                            iReadOnly = 2 'check for private content marked as read only
                        Else
                            iReadOnly = 1
                        End If
                    End If
                End If

                If bHasAccess Then
                    ' A nonzero go-live result reloads the show copy, and an empty reload leaves
                    ' access denied.
                    Dim bGoLive As Boolean = pCheckGoLive(cContent("ContentStatus"), ID, cContent("GoLive")) <> 0
                    If strError.Length > 0 Then
                        Throw New Exception(strError)
                    End If
                    If bGoLive Then
                        bHasAccess = False
                        cContent = data.GetContentToShow(ID)
                    End If
                    If cContent.Count > 0 Then
                        bHasAccess = True
                    End If
                    If bHasAccess Then
                        If pCheckEndDate_action(cContent, False) Then 'checking endDate has to be done last becoz this method can modify the cCont collection.
                            bHasAccess = False
                        End If
                    End If
                End If
                If Len(strError) <> 0 Then
                    bHasAccess = False
                End If

            End If

            If bHasAccess Then
                'if the content is private (membership) content then check for proper membership rights.
                    If CBool(cContent("PrivateContent")) = True Then
                        ' bPrivateContent is set even when access is then refused, so the denied
                        ' block still reports the item as private.
                        bHasAccess = False
                        bPrivateContent = True
                        If Not (userIDLocal = 0 Or userIDLocal.ToString.Length = 0) Then
                            ' iReadOnly 2 grants access outright, 0 needs the ReadOnly permission,
                            ' and 1 denies, because no branch handles it.
                            If (iReadOnly = 2) Then
                                bHasAccess = True
                            ElseIf iReadOnly = 0 Then
                                If IsAllowed(ID, 0, "content", "ReadOnly", 0) Then
                                    If strError.Length > 0 Then
                                        Throw New Exception(strError)
                                    End If
                                    bHasAccess = True
                                End If
                            End If
                        End If
                    End If
            End If

            If bHasAccess Then
                ' The block carries the requested ID, not a value read back from the collection.
                oShowContent.ContentID = ID
                oShowContent.Title = cContent("ContentTitle")
                oShowContent.ContentLanguage = cContent("ContentLanguage")
                oShowContent.FolderID = cContent("FolderID")
                oShowContent.ContentType = cContent("ContentType")
                oShowContent.PrivateContent = bPrivateContent

                If Common.EkFunctions.DoesKeyExist(cContent, "ContentHTML") Then
                    If oShowContent.ContentType = Common.EkEnumeration.CMSContentType.Multimedia Then

                        If Not (bRetainMultimediaXml) Then
                            If Not cContent("ContentHTML").ToString() = "" Then
                                Dim initialTags As String = String.Empty
                                ' Keeps everything up to and including the closing root tag; 7 is
                                ' the length of "</root>". With the tag at index 100, Substring(0,
                                ' 107) is passed to the snippet builder.
                                initialTags = cContent("ContentHTML").Substring(0, cContent("ContentHTML").IndexOf("</root>") + 7)
                                oShowContent.Html = CreateMultimediaSnippetHtml(initialTags, oShowContent.ContentID, oShowContent.PrivateContent)
                            End If
                        Else
                            ' With bRetainMultimediaXml True, the stored multimedia XML is
                            ' returned unchanged.
                            oShowContent.Html = cContent("ContentHTML")
                        End If
                    Else
                        oShowContent.Html = cContent("ContentHTML")
                    End If
                End If
                oShowContent.ContentStatus = cContent("ContentStatus")
                oShowContent.EndDate = cContent("EndDate")
                oShowContent.EndDateAction = cContent("EndDateAction")
                oShowContent.DisplayEndDate = cContent("DisplayEndDate")
                oShowContent.GoLiveDate = cContent("GoLive")
                oShowContent.DisplayGoLiveDate = cContent("DisplayGolive")
                oShowContent.AssetData = New Common.AssetData
                If Common.EkFunctions.DoesKeyExist(cContent, "AssetID") Then
                    oShowContent.AssetData.Id = cContent("AssetID")
                    If Common.EkFunctions.DoesKeyExist(cContent, "FileExtension") Then
                        oShowContent.AssetData.FileExtension = cContent("FileExtension")
                    End If
                    If Common.EkFunctions.DoesKeyExist(cContent, "AssetVersion") Then
                        oShowContent.AssetData.Version = cContent("AssetVersion")
                    End If
                    If Common.EkFunctions.DoesKeyExist(cContent, "MimeType") Then
                        oShowContent.AssetData.MimeType = cContent("MimeType")
                    End If
                End If

                ' A non-empty XmlConfiguration collection means XSLT settings exist. The
                ' placeholder branches above set it to an empty collection, so those records take
                ' the Else path.
                If (cContent("XmlConfiguration").Count) Then
                    Dim PathCollection As Collection
                    Dim PathCollectionPhys As Collection
                    Dim PathCollectionLogic As Collection

                    ' The lookups below read "PhysPathComplete" and "LogicalPathComplete" from
                    ' this same collection after this call.
                    pCompleteXmlPaths(CType(cContent("XmlConfiguration"), Collection))
                    If strError.Length > 0 Then
                        Throw New Exception(strError)
                    End If
                    PathCollection = New Collection
                    PathCollectionPhys = New Collection
                    PathCollectionLogic = New Collection

                    PathCollection = cContent("XmlConfiguration")

                    PathCollectionPhys = PathCollection("PhysPathComplete")
                    PathCollectionLogic = PathCollection("LogicalPathComplete")

                    ' Each XSLT slot prefers the physical path and falls back to the logical one
                    ' when the physical entry is empty. For example, an empty physical Xslt1 with
                    ' a logical "a.xslt" yields "a.xslt".
                    If Len(PathCollectionPhys("Xslt1")) <> 0 Then
                        oShowContent.Xslt1 = PathCollectionPhys("Xslt1")
                    Else
                        oShowContent.Xslt1 = PathCollectionLogic("Xslt1")
                    End If
                    If Len(PathCollectionPhys("Xslt2")) <> 0 Then
                        oShowContent.Xslt2 = PathCollectionPhys("Xslt2")
                    Else
                        oShowContent.Xslt2 = PathCollectionLogic("Xslt2")
                    End If
                    If Len(PathCollectionPhys("Xslt3")) <> 0 Then
                        oShowContent.Xslt3 = PathCollectionPhys("Xslt3")
                    Else
                        oShowContent.Xslt3 = PathCollectionLogic("Xslt3")
                    End If
                    If Len(PathCollectionPhys("Xslt4")) <> 0 Then
                        oShowContent.Xslt4 = PathCollectionPhys("Xslt4")
                    Else
                        oShowContent.Xslt4 = PathCollectionLogic("Xslt4")
                    End If
                    If Len(PathCollectionPhys("Xslt5")) <> 0 Then
                        oShowContent.Xslt5 = PathCollectionPhys("Xslt5")
                    Else
                        oShowContent.Xslt5 = PathCollectionLogic("Xslt5")
                    End If

                    oShowContent.DefaultXslt = PathCollection("DefaultXslt")
                    oShowContent.PackageDisplayXslt = PathCollection("PackageDisplayXslt")
                    oShowContent.FieldList = PathCollection("FieldList")
                Else
                    oShowContent.Xslt1 = ""
                    oShowContent.Xslt2 = ""
                    oShowContent.Xslt3 = ""
                    oShowContent.Xslt4 = ""
                    oShowContent.Xslt5 = ""
                    oShowContent.PackageDisplayXslt = ""
                    oShowContent.DefaultXslt = 1
                    oShowContent.FieldList = ""
                    ' TemplateID is filled only when there is no XML configuration.
                    oShowContent.TemplateID = cContent("TemplateID")
                End If
                ' The configuration is dropped from the working collection once its paths are
                ' copied into the block.
                cContent.Remove("XmlConfiguration")

            Else 'has access returns false
                ' The denied result is still a block, not Nothing: ID 0, empty strings,
                ' ContentType 1, DefaultXslt 1 and EndDateAction 1.
                cContent = New Collection
                oShowContent.ContentID = 0
                oShowContent.ContentLanguage = 0
                oShowContent.Html = ""
                oShowContent.Title = ""
                oShowContent.FolderID = 0
                oShowContent.ContentType = 1
                oShowContent.Xslt1 = ""
                oShowContent.Xslt2 = ""
                oShowContent.Xslt3 = ""
                oShowContent.Xslt4 = ""
                oShowContent.Xslt5 = ""
                oShowContent.PackageDisplayXslt = ""
                oShowContent.DefaultXslt = 1
                oShowContent.ContentStatus = ""
                oShowContent.EndDateAction = 1
                oShowContent.DisplayEndDate = ""
                oShowContent.DisplayGoLiveDate = ""
                oShowContent.PrivateContent = bPrivateContent
                oShowContent.FieldList = ""

            End If


            Return oShowContent
        Catch ex As Exception
            ' The block is cleared before the exception is passed to EkException.ThrowException.
            oShowContent = Nothing
            EkException.ThrowException(ex)
        Finally
            ' The request language is restored on every path, including a successful return.
            Me.m_RequestInfo.ContentLanguage = languageidLocal
            cContent = Nothing
            data = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Deletes one content item and the items tied to it. The library entry goes first, then its
    ''' tasks are moved to state 9 and unassigned, and then the content row is deleted. The returned
    ''' flag is the DeleteContent result alone, because each step overwrites myValue.
    ''' </summary>
    Private Function pDeletev2_0(ByVal cId As Long) As Boolean
        Dim myValue As Boolean
        Try

            Dim strTaskIDs As String
            Dim cmsTask As New EkTask(m_RequestInfo)

            Dim data As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            ' The sub type is read before deletion, while the record can still be fetched, because
            ' it decides the page-builder search update afterwards.
            Dim deletedContentSubType As Long = GetContentByIDv2_0(cId)("ContentSubType")
            'If the content is deleted, remove that content from library and collections.
            myValue = data.DeleteLibraryItemByContentID(cId)

            ' The task id string from the data layer is passed unchanged to both task calls below.
            strTaskIDs = data.GetTaskIDs(cId, -1, -1, 1, False)
            myValue = cmsTask.SetStateForTasks(strTaskIDs, 9) 'DELETED
            myValue = cmsTask.UnAssignContentForTasks(strTaskIDs, cId)

            ' Tasks are detached before the content row goes, so they are not left pointing at an
            ' item that no longer exists.
            myValue = data.DeleteContent(cId, False)
            ' Sub types 1 and 3 skip the page-builder search update; every other sub type triggers
            ' it after the delete.
            If Not ((deletedContentSubType = 1) OrElse (deletedContentSubType = 3)) Then
                UpdatePageBuilderSearch(cId)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myValue
    End Function

    ' @Depricated, please use the equivalent in ContentApi.
    Public Sub DeleteContent(ByVal id As Long)
    
      ' Wraps the id in a collection under "ContentID", the shape the collection-based delete
      ' takes, and discards its result.
      Dim contentFields As Collection
       contentFields = New Collection

      contentFields.Add(id, "ContentID")

       DeleteContentv2_0(contentFields)

    End Sub
 

End Class
