' Deletes content items and copies them into other folders, working through request-scoped data
' objects built from the shared m_RequestInfo. For a delete, DeleteContentv2_0 checks permissions
' and may switch the request's content language. It then hands off to pDeleteContent, which runs
' the checks and cleanup steps in order before the row delete. For a copy, the public copy entry
' points reach one of two loops. Each loop splits comma-separated ids and languages, reads each
' source item as a keyed Collection, rewrites its keys and adds it as new content. It then checks
' in the new item and can submit it for publication. Both paths change
' m_RequestInfo.ContentLanguage while working and restore it in a Finally block, so callers get
' back the language they started with.
Imports System.Data.Common
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.API.Membership.UserGroup
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.API.Task
Imports Jallavik.Cms.Framework.Settings.GlobalSettings

Partial Public Class EkContent
    Implements IPermission

#Region " Members "
#End Region

#Region "Delete Content"

    ''' <summary>
    ''' ContentObj must hold "ContentID". An optional "LangID" switches the request language for the
    ''' length of this call, and an optional "Override" can bypass the permission check. Failure
    ''' comes back only as an exception. When the delete completes, the result is whatever
    ''' pDeleteContent returns, which is False.
    ''' </summary>
    Public Function DeleteContentv2_0(ByVal ContentObj As Collection) As Boolean
        Dim contentID As Long
        Dim defaultContentLanguage As Integer
        Try
            ' The current language is saved before it is overwritten. The Finally block restores
            ' it under the same "LangID" condition, so the saved value is read only when it was
            ' set.
            If EkFunctions.DoesKeyExist(ContentObj, "LangID") Then
                defaultContentLanguage = m_RequestInfo.ContentLanguage
                m_RequestInfo.ContentLanguage = CInt(ContentObj("LangID"))
            End If
            contentID = CLng(ContentObj("ContentID"))

            ' Throws only when all three hold: the caller is not an admin, lacks content delete
            ' permission, and "Override" is absent or False. Example: a non-admin with no delete
            ' right who passes Override = True gets through.
            If Not IsAllowed(contentID, 0, "users", "IsAdmin", 0) AndAlso _
                Not IsAllowed(contentID, 0, "content", "delete", 0) AndAlso _
                ((EkFunctions.DoesKeyExist(ContentObj, "Override") AndAlso CBool(ContentObj("Override") = False)) OrElse (Not EkFunctions.DoesKeyExist(ContentObj, "Override"))) Then 'Check if whether user has permissions to delete content
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            Return pDeleteContent(ContentObj)
        Catch ex As Exception
            ' Any failure, including the permission exception above, is routed through
            ' EkException.ThrowException, and the Finally block still restores the language.
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            If EkFunctions.DoesKeyExist(ContentObj, "LangID") Then
                m_RequestInfo.ContentLanguage = defaultContentLanguage
            End If
        End Try
    End Function

    ''' <summary>
    ''' Order matters here. Existence and ordered-product checks come before anything is removed.
    ''' Library items, tasks and the search index entry are cleared next, then the content row is
    ''' deleted, and the page builder search is updated last.
    ''' </summary>
    Private Function pDeleteContent(ByVal ContentObj As Collection) As Boolean
        Dim contentID As Long

        Try
            contentID = CLng(ContentObj("ContentID"))
            ' Defaults to 0 when the key is absent. With that default, the page builder search
            ' update at the end still runs.
            Dim ContentSubType As Long = 0
            If EkFunctions.DoesKeyExist(ContentObj, "ContentSubType") Then
                ContentSubType = CLng(ContentObj("ContentSubType"))
            End If

            Dim m_refContent As New EkContentRW(m_RequestInfo)
            Dim m_refContentObject As New EkContent(m_RequestInfo)
            Dim _xmlIndexer As New EkXmlIndexing(m_RequestInfo)

            ' An id with no matching content stops the delete before any cleanup happens.
            If m_refContent.GetContentByID(contentID, False, False, True).Count = 0 Then
                Throw (New Exception("com: no content block id"))
            End If

            ' Refuses the delete only for a product that has orders and exactly one language
            ' entry. Example: ordered = 3 with two language entries proceeds, so one language
            ' version can still be removed.
            Dim [ordered] As Long = m_refContent.IsOrdered(contentID)
            If (([ordered] > 0) AndAlso m_refContent.GetEntryLanguageCount(contentID) = 1) Then
                Throw (New Exception(GetMessage("lbl err ordered products cannot be deleted")))
            End If

            'check if image is aready in select library app image
            m_refContent.DeleteLibraryItemByContentID(contentID)

            Dim taskIds As String

            ' The task ids come back as one comma-separated string, which is why the non-admin
            ' branch below splits on commas.
            taskIds = m_refContent.GetTaskIDs(contentID, -1, -1, 1, False)
            Dim task As New EkTask(m_RequestInfo)
            ' Tasks are unassigned from this content before they are deleted.
            task.UnAssignContentForTasks(taskIds, contentID)
            ' Admins delete every task in one call with the whole id list. Other callers delete
            ' one id per call. Splitting an empty string yields one empty element, so that branch
            ' still makes a single call.
            If m_refContentObject.IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                task.DeleteTasks(taskIds, 9, True)
            Else
                Dim taskIdArr() As String
                Dim i As Integer
                taskIdArr = taskIds.Split(","c)
                For i = 0 To taskIdArr.Length - 1
                    task.DeleteTasks(taskIdArr(i), 9, True)
                Next i
            End If

            '''Remove search index, if enabled
            _xmlIndexer.RemoveIndexDoc(contentID)

            ' Only the master layout dependency failure is turned into a detailed message. Every
            ' other delete error is rethrown to the outer handler.
            Try
                m_refContent.DeleteContent(contentID, False)
            Catch ex As Exception
                ' This branch is chosen by matching text inside the exception message, so it
                ' depends on that exact wording.
                If (ex.Message.Contains("content or folders depend on this master layout")) Then
                    Dim template As TemplateData

                    ' If no template is found, or the template has no folder or content usage, the
                    ' caught exception is not rethrown. Execution then continues past this Try
                    ' block.
                    template = ObjectFactory.GetTemplateModel().FindByMasterLayoutID(contentID)
                    If (Not (template Is Nothing)) Then
                        Dim arrFolderTemplateUsage() As Long
                        Dim oContentTemplateUsage As Collection
                        arrFolderTemplateUsage = m_refContentObject.GetTemplateDefaultFolderUsage(template.Id)
                        oContentTemplateUsage = m_refContentObject.GetTemplateContentBlockUsage(template.Id)
                        ' The message lists folders and content items that use the template, with
                        ' entries separated by a comma and a line break.
                        If (arrFolderTemplateUsage.Length > 0) Or (oContentTemplateUsage.Count > 0) Then
                            Dim usageMsg As New System.Text.StringBuilder
                            Dim usageList As Collection
                            Dim i As Integer
                            Dim cnt As ContentData
                            usageMsg.Append("Could not delete master layout." + vbCrLf)
                            If ((arrFolderTemplateUsage.Length > 0)) Then
                                usageMsg.Append(" The following folders are associated with it:" + vbCrLf)
                                ' The first folder is appended without a leading separator. The
                                ' loop from index 1 then adds a comma before each further folder
                                ' path.
                                usageMsg.Append(m_refContentObject.GetFolderById(arrFolderTemplateUsage(0)).NameWithPath)
                                For i = 1 To arrFolderTemplateUsage.Length - 1
                                    usageMsg.Append("," + vbCrLf + m_refContentObject.GetFolderById(arrFolderTemplateUsage(i)).NameWithPath)
                                Next
                            End If
                            If (oContentTemplateUsage.Count > 0) Then
                                usageMsg.Append(vbCrLf + "The following content is associated with it:" + vbCrLf)
                                ' The usage result is a one-based VB Collection, and each entry is
                                ' itself a Collection holding "content_id". Item 1 is written
                                ' first, then items 2 to Count, each with a leading comma.
                                usageList = CType(oContentTemplateUsage(1), Collection)
                                cnt = m_refContentObject.GetContentById(CType(usageList.Item("content_id"), Long), EkContent.ContentResultType.Published)
                                ' Each content entry is written as Title(Id, LanguageId), for
                                ' example Home(42, 1), using the published version of the content.
                                usageMsg.Append(cnt.Title & "(" & cnt.Id & ", " & cnt.LanguageId & ")")
                                For i = 2 To oContentTemplateUsage.Count
                                    usageList = CType(oContentTemplateUsage(i), Collection)
                                    cnt = m_refContentObject.GetContentById(CType(usageList.Item("content_id"), Long), EkContent.ContentResultType.Published)
                                    usageMsg.Append("," + vbCrLf + cnt.Title & "(" & cnt.Id & ", " & cnt.LanguageId & ")")
                                Next
                            End If
                            ' The usage listing replaces the original exception, so callers see
                            ' which folders and content block the delete.
                            Throw New Exception(usageMsg.ToString())
                        End If
                    End If
                Else
                    Throw (ex)

                End If
            End Try

            ' The page builder search update runs for every subtype except 1 and 3.
            If ContentSubType <> 1 AndAlso ContentSubType <> 3 Then
                UpdatePageBuilderSearch(contentID)
            End If

            ' This return is reached only after every step above has run without throwing.
            Return False
        Catch ex As Exception
            ' Errors go back to the caller. When called from DeleteContentv2_0, that is where the
            ' exception handling and language reset happen.
            Throw (ex)
        End Try
    End Function

#End Region

#Region "Make/Copy Content"

    ''' <summary>
    ''' Requires only a logged-in caller. Returns True when the asset copy call returns without
    ''' throwing, and failures are passed to EkException.ThrowException.
    ''' </summary>
    Public Function MakeCopyDMSAsset(ByRef strAssetID As String, ByRef strAssetVersion As String) As Boolean
        Try
            If Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            Dim refContent As New EkContentRW(m_RequestInfo)
            refContent.MakeCopyDMSAsset(strAssetID, strAssetVersion)
            Return True
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Forwards every argument unchanged to CopyReplaceCommunityDocument and returns its result.
    ''' </summary>
    Public Function CopyReplaceDocument(ByVal cId As Object, ByVal cLanguages As Object, ByVal targetFolderID As Long, Optional ByVal SetPublished As Boolean = False, Optional ByVal bCopyReplace As Boolean = False, Optional ByVal strAssetID As String = "", Optional ByVal destId As Long = 0) As Long

        CopyReplaceDocument = CopyReplaceCommunityDocument(cId, cLanguages, targetFolderID, SetPublished, bCopyReplace, strAssetID, destId)
    End Function
    ''' <summary>
    ''' cId and cLanguages are parallel comma-separated lists. With bCopyReplace set, keys are added
    ''' so the add call receives the original asset id and destId. The result is the new id of the
    ''' last item processed. It is assigned in Finally and stays 0 if nothing was added.
    ''' </summary>
    Public Function CopyReplaceCommunityDocument(ByVal cId As Object, ByVal cLanguages As Object, ByVal targetFolderID As Long, Optional ByVal SetPublished As Boolean = False, Optional ByVal bCopyReplace As Boolean = False, Optional ByVal strAssetID As String = "", Optional ByVal destId As Long = 0) As Long
        Dim newContentID As Long = 0

        Dim contentID As Long = 0
        Dim defaultLanguage As Long
        Dim contentLanguage As Long
        Dim contentLanguages() As String
        Dim contentLanguageID() As String
        Dim ContentToCopy As Collection
        Dim AdditionalEventDataCollection As Collection
        Dim refContent As EkContentRW
        Dim bAllowed As Boolean = False

        Dim xTemplateID As Long
        Dim xXmlID As Long
        Dim sameTemplate As Boolean = False
        Dim sameXml As Boolean = False
        Dim _xmlIndexer As EkXmlIndexing
        Dim defaultFolderId As Long = 0
        Dim defaultTemplate As TemplateData

        Try

            _xmlIndexer = New EkXmlIndexing(m_RequestInfo)
            ' The starting language is kept in defaultLanguage and restored in Finally.
            ' contentLanguage carries across loop passes.
            defaultLanguage = m_RequestInfo.ContentLanguage
            contentLanguage = m_RequestInfo.ContentLanguage

            ' Validate that user has permission to ADD to target folder.
            bAllowed = IsARoleMember(EkEnumeration.CmsRoleIds.AdminFolderUsers, m_RequestInfo.CallerId, False) _
                       OrElse IsARoleMember(EkEnumeration.CmsRoleIds.MoveOrCopy, m_RequestInfo.CallerId, False) _
                       OrElse (IsAllowed(targetFolderID, CInt(cLanguages), "folder", "Add", 0))
            ' The caller passes if any one of three grants holds: the folder admin role, the
            ' move-or-copy role, or Add permission on the target folder. For the folder check,
            ' cLanguages is converted to Integer.
            If (Not bAllowed) Then
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission")))
            End If
            refContent = New EkContentRW(m_RequestInfo)

            ' Example: cId "10,11" with cLanguages "1" copies item 10 in language 1. Item 11 has
            ' no language entry, so it reuses language 1 from the previous pass.
            contentLanguages = Split(CStr(cId), ",")

            contentLanguageID = Split(CStr(cLanguages), ",")

            Dim idx As Long
            For idx = LBound(contentLanguages) To UBound(contentLanguages)

                contentID = CType(contentLanguages(idx), Long)
                If (contentLanguageID.Length > idx) Then
                    contentLanguage = CType(contentLanguageID(idx), Long)
                    m_RequestInfo.ContentLanguage = CInt(contentLanguage)
                End If

                ' The source is read under the language just set on m_RequestInfo.
                ContentToCopy = Me.GetContentByIDv2_0(contentID)

                ' The source's template and XML configuration are compared with the defaults of
                ' its current folder. When they match, no explicit override is sent. When the
                ' folder id is not numeric, both are treated as matching.
                Dim xmlconfig As MultiConfigData = refContent.GetXmlConfig(contentID, CInt(contentLanguage))
                xTemplateID = xmlconfig.TemplateID
                xXmlID = xmlconfig.XmlID
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(ContentToCopy.Item("FolderID"))) Then
                    defaultFolderId = CType(ContentToCopy("FolderID"), Long)
                    defaultTemplate = GetTemplateByFolderID(defaultFolderId)
                    sameTemplate = (xTemplateID = defaultTemplate.Id)
                    sameXml = (refContent.GetDefaultXmlConfig(defaultFolderId) = xXmlID)
                Else
                    defaultFolderId = -1
                    defaultTemplate = Nothing
                    sameTemplate = True
                    sameXml = True
                End If

                ' An empty source collection is skipped, and newContentID keeps its value from the
                ' previous pass.
                If (0 = ContentToCopy.Count) Then
                    ' There is nothing to copy.
                    '
                    Continue For
                End If

                ' The source collection is reshaped into an add request. ContentID is dropped so a
                ' new id is created, FolderID becomes the target, and SearchText is built from
                ' ContentHtml with the HTML removed.
                ContentToCopy.Add(True, "AddToQlink", Nothing, Nothing)

                ' Replace some items.
                '
                ContentToCopy.Remove("ContentID")
                ContentToCopy.Remove("FolderID")
                ContentToCopy.Add(targetFolderID, "FolderID", Nothing, Nothing)
                ' No need to search encoded html.
                ContentToCopy.Add(Jallavik.Cms.Common.EkFunctions.RemoveHTML(CStr(ContentToCopy("ContentHtml"))), "SearchText", Nothing, Nothing)
                ContentToCopy.Add(True, "DMSCopyAsset", Nothing, Nothing)

                ' Remove dms asset url
                If (EkFunctions.DoesKeyExist(ContentToCopy, "AssetUrl")) Then
                    ' A VB Collection rejects a duplicate key on Add. That is why keys that may
                    ' already exist are removed before they are added again.
                    ContentToCopy.Remove("AssetUrl")
                End If

                ' Override the template and xml defaults.
                '
                If (False = sameTemplate) AndAlso (0 < xTemplateID) Then
                    If (EkFunctions.DoesKeyExist(ContentToCopy, "MultiTemplateID")) Then
                        ContentToCopy.Remove("MultiTemplateID")
                    End If

                    ContentToCopy.Add(xTemplateID, "MultiTemplateID", Nothing, Nothing)
                End If
                ' The same rule applies to the XML configuration: it is sent only when it differs
                ' from the folder default and is positive.
                If (False = sameXml) AndAlso (0 < xXmlID) Then
                    If (EkFunctions.DoesKeyExist(ContentToCopy, "MultiXmlID")) Then
                        ContentToCopy.Remove("MultiXmlID")
                    End If

                    ContentToCopy.Add(xXmlID, "MultiXmlID", Nothing, Nothing)
                End If

                ' Check to see if the folder's inherited from another folder. If the folder IS inheriting from another folder
                ' then set the new content's inherited from id to the ID of the folder inherited from.  Of course we only
                ' need this for when the content is being copied to a new folder.  Could take a performance hit.  Trying to fix
                ' bug that happens on the widget.
                '
                Dim targetFolderInfo As Collection = refContent.GetFolderInfov2_0(targetFolderID, True, False, False)
                ' Inheriting content is re-pointed at the target's permission source. Example:
                ' target 20 inheriting from 3 gives InheritedFrom = 3, and target 20 not
                ' inheriting gives 20. Non-inheriting content keeps its own value.
                If (CBool(ContentToCopy("Inherited"))) Then
                    ContentToCopy.Remove("InheritedFrom")
                    If (CBool(targetFolderInfo("Inherited"))) Then
                        ContentToCopy.Add(targetFolderInfo("InheritedFrom"), "InheritedFrom", Nothing, Nothing)
                    Else
                        ContentToCopy.Add(targetFolderInfo("FolderID"), "InheritedFrom", Nothing, Nothing)
                    End If
                End If
                targetFolderInfo = Nothing

                ' The source id goes along with the request. With bCopyReplace, "ContentId" is set
                ' to destId together with the replace flag and original asset id.
                ContentToCopy.Add(contentID, "CopyContentFromId")
                If bCopyReplace Then
                    ContentToCopy.Add(bCopyReplace.ToString, "CopyReplace")
                    ContentToCopy.Add(strAssetID, "OrigAssetID")
                    ContentToCopy.Add(destId, "ContentId")
                End If
                ' Adds the reshaped collection as new content and returns the new id used by every
                ' later step in this pass.
                newContentID = Me.AddNewContentv2_0(ContentToCopy)

                ' If the content is a form then, copy all of the form data to the new form
                ''
                If ((ContentToCopy("ContentType") = EkEnumeration.CMSContentType.Forms) Or (ContentToCopy("ContentType") = EkEnumeration.CMSContentType.Forms)) Then
                    refContent.CloneForm(contentID, newContentID)
                End If
                ' A non-empty XML configuration triggers a second properties update carrying its
                ' CollectionID, the inheritance flag and searchability. The Count check relies on
                ' late binding.
                If ContentToCopy("XmlConfiguration").Count Then
                    AdditionalEventDataCollection = New Collection()
                    AdditionalEventDataCollection.Add(newContentID, "ContentID", Nothing, Nothing)
                    AdditionalEventDataCollection.Add(ContentToCopy("XmlInherited"), "XmlInherited", Nothing, Nothing)
                    AdditionalEventDataCollection.Add(ContentToCopy("XmlConfiguration")("CollectionID"), "CollectionID", Nothing, Nothing)
                    AdditionalEventDataCollection.Add(ContentToCopy("IsSearchable"), "IsSearchable", Nothing, Nothing)
                    Me.UpdateContentProperties(AdditionalEventDataCollection)
                    AdditionalEventDataCollection = Nothing
                End If

                ' Check-in comes before the optional submission for publication.
                CheckIn(newContentID, "")

                If (SetPublished) Then
                    Me.SubmitForPublicationv2_0(newContentID, targetFolderID, "")
                End If

                ' A multiconfig entry is created only when the template matched the folder
                ' default. Otherwise the template was already sent as MultiTemplateID. Either way,
                ' a positive template id leads to indexing of the new item.
                If (0 < xTemplateID) Then
                    If (sameTemplate) Then
                        refContent.CreateMulticonfigEntry(newContentID, targetFolderID, CInt(contentLanguage), xTemplateID, xXmlID)
                    End If
                    _xmlIndexer.IndexDoc(newContentID, False)
                End If

            Next idx

        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw ex

        Catch ex As Exception
            Throw New Exception(ex.Message + "[EkContent][CopyContentByID]")

        Finally
            ' Reset language to user's contextual/default content language.
            m_RequestInfo.ContentLanguage = CInt(defaultLanguage)

            ' Setting the return value in Finally means the last new id is what the function
            ' yields on a normal return.
            CopyReplaceCommunityDocument = newContentID

            AdditionalEventDataCollection = Nothing
            refContent = Nothing
            _xmlIndexer = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Copies with the community override off, going through the public CopyCommunityDocument
    ''' overload.
    ''' </summary>
    Public Function CopyContentByID(ByVal cId As Object, ByVal cLanguages As Object, ByVal targetFolderID As Long, Optional ByVal SetPublished As Boolean = False) As Long
        CopyContentByID = CopyCommunityDocument(cId, cLanguages, targetFolderID, SetPublished, False)

    End Function

    ''' <summary>
    ''' Copies every translated language of one item into the same new id. The first pass passes 0
    ''' and gets a new id back. Later passes pass that id, so each language joins it. Example:
    ''' languages 1 and 2 create id 500 and then add language 2 to 500. Returns 0 when there are no
    ''' translations.
    ''' </summary>
    Public Function CopyAllLanguageContent(ByVal contentId As Long, ByVal targetFolderId As Long, ByVal SetPublished As Boolean) As Long
        Dim newcontentId As Long = 0
        Dim illist As New List(Of LanguageData)
        Try
            Dim cdata As New EkContentRW(Me.m_RequestInfo)
            illist = cdata.GetAllTranslatedLanguages(contentId)
            If Not illist Is Nothing AndAlso illist.Count > 0 Then
                Dim li As LanguageData
                For Each li In illist
                    newcontentId = CopyCommunityDocument(contentId, li.Id, targetFolderId, SetPublished, False, newcontentId)
                Next
            End If
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw ex
        Catch exConvPop As Exception
            Throw New Exception(exConvPop.Message + "[EkContent][CopyAllLanguageContent]")
        End Try
        Return newcontentId
    End Function

    ''' <summary>
    ''' Returns the number of translated languages, or 0 when the list is null or empty.
    ''' </summary>
    Public Function CountAllLanguageContent(ByVal contentId As Long) As Integer
        Dim count As Integer = 0
        Dim illist As New List(Of LanguageData)
        Try
            Dim cdata As New EkContentRW(Me.m_RequestInfo)
            illist = cdata.GetAllTranslatedLanguages(contentId)
            If Not illist Is Nothing AndAlso illist.Count > 0 Then
                count = illist.Count
            End If

        Catch exConvPop As Exception
            Throw New Exception(exConvPop.Message + "[EkContent][CountAllLanguageContent]")
        End Try

        Return count
    End Function

    ''' <summary>
    ''' Passes 0 as the target id, so each copy gets a new id.
    ''' </summary>
    Public Function CopyCommunityDocument(ByVal cId As Object, ByVal cLanguages As Object, ByVal targetFolderID As Long, Optional ByVal SetPublished As Boolean = False, Optional ByVal bCommunityOverride As Boolean = False) As Long
        Return CopyCommunityDocument(cId, cLanguages, targetFolderID, SetPublished, bCommunityOverride, 0)
    End Function
    ''' <summary>
    ''' Follows the same per-item flow as CopyReplaceCommunityDocument, with some differences. The
    ''' folder Add check uses language 0, and bCommunityOverride can grant permission. Catalog
    ''' entries go through the catalog entry copy. Each item fires before and after copy hooks, and
    ''' event data and thumbnails are copied as well.
    ''' </summary>
    Private Function CopyCommunityDocument(ByVal cId As Object, ByVal cLanguages As Object, ByVal targetFolderID As Long, ByVal SetPublished As Boolean, ByVal bCommunityOverride As Boolean, ByVal contentId As Long) As Long
        Dim newContentID As Long = 0

        Dim sourceContentID As Long = 0
        Dim defaultLanguage As Long
        Dim contentLanguage As Long
        Dim contentLanguages() As String
        Dim contentLanguageID() As String
        Dim ContentToCopy As Collection
        Dim AdditionalEventDataCollection As Collection
        Dim refContent As EkContentRW
        Dim bAllowed As Boolean = False

        Dim xTemplateID As Long
        Dim xXmlID As Long
        Dim sameTemplate As Boolean = False
        Dim sameXml As Boolean = False
        Dim _xmlIndexer As EkXmlIndexing
        Dim defaultFolderId As Long = 0
        Dim defaultTemplate As TemplateData

        Try

            _xmlIndexer = New EkXmlIndexing(m_RequestInfo)
            defaultLanguage = m_RequestInfo.ContentLanguage
            contentLanguage = m_RequestInfo.ContentLanguage

            ' Validate that user has permission to ADD to target folder.
            bAllowed = IsARoleMember(EkEnumeration.CmsRoleIds.AdminFolderUsers, m_RequestInfo.CallerId, False) _
                       OrElse IsARoleMember(EkEnumeration.CmsRoleIds.MoveOrCopy, m_RequestInfo.CallerId, False) _
                       OrElse (IsAllowed(targetFolderID, 0, "folder", "Add", 0))

            ' The community override grants permission whenever the role and folder checks have
            ' all failed.
            If (bCommunityOverride And (Not bAllowed)) Then
                bAllowed = True
            End If
            If (Not bAllowed) Then
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission")))
            End If
            refContent = New EkContentRW(m_RequestInfo)

            contentLanguages = Split(CStr(cId), ",")

            contentLanguageID = Split(CStr(cLanguages), ",")

            Dim idx As Long
            For idx = LBound(contentLanguages) To UBound(contentLanguages)

                sourceContentID = CType(contentLanguages(idx), Long)
                If (contentLanguageID.Length > idx) Then
                    contentLanguage = CType(contentLanguageID(idx), Long)
                    m_RequestInfo.ContentLanguage = CInt(contentLanguage)
                End If

                ContentToCopy = Me.GetContentByIDv2_0(sourceContentID)

                ' Type and subtype are read first because they choose the catalog branch here and
                ' the calendar step later.
                Dim contentType As Long = CLng(ContentToCopy.Item("ContentType"))
                Dim contentSubType As Long = CLng(ContentToCopy.Item("ContentSubType"))

                ' The before hook runs ahead of any write. It gets 0 as the new id because none
                ' exists yet.
                OnBeforeCopyContent(sourceContentID, 0)

                ' Catalog entries skip the collection-based path entirely. The catalog copy is
                ' given the target folder and publish flag directly.
                If (contentType = EkEnumeration.CMSContentType.CatalogEntry) Then
                    newContentID = ObjectFactory.GetCatalogEntry(m_RequestInfo).Copy(sourceContentID, targetFolderID, SetPublished, Nothing)
                Else
                    Dim xmlconfig As MultiConfigData = refContent.GetXmlConfig(sourceContentID, CInt(contentLanguage))
                    xTemplateID = xmlconfig.TemplateID
                    xXmlID = xmlconfig.XmlID
                    If (Jallavik.Cms.Common.EkFunctions.IsNumeric(ContentToCopy.Item("FolderID"))) Then
                        defaultFolderId = CType(ContentToCopy("FolderID"), Long)
                        defaultTemplate = GetTemplateByFolderID(defaultFolderId)
                        sameTemplate = (xTemplateID = defaultTemplate.Id)
                        sameXml = (refContent.GetDefaultXmlConfig(defaultFolderId) = xXmlID)
                    Else
                        defaultFolderId = -1
                        defaultTemplate = Nothing
                        sameTemplate = True
                        sameXml = True
                    End If

                    ' Copy only when there is something to copy.
                    '
                    If (0 <> ContentToCopy.Count) Then

                        ContentToCopy.Add(True, "AddToQlink", Nothing, Nothing)

                        ' Replace some items.
                        '
                        ContentToCopy.Remove("ContentID")
                        ' A positive contentId is put back as "ContentID", so the add attaches
                        ' this language to that existing id instead of creating a new one.
                        If (0 < contentId) Then
                            ContentToCopy.Add(contentId, "ContentID")
                        End If
                        ContentToCopy.Remove("FolderID")
                        ContentToCopy.Add(targetFolderID, "FolderID", Nothing, Nothing)
                        ' No need to search encoded html.
                        ContentToCopy.Add(Jallavik.Cms.Common.EkFunctions.RemoveHTML(CStr(ContentToCopy("ContentHtml"))), "SearchText", Nothing, Nothing)
                        ContentToCopy.Add(True, "DMSCopyAsset", Nothing, Nothing)

                        ' Remove dms asset url
                        If (EkFunctions.DoesKeyExist(ContentToCopy, "AssetUrl")) Then
                            ContentToCopy.Remove("AssetUrl")
                        End If

                        ' Override the template and xml defaults.
                        '
                        If (False = sameTemplate) AndAlso (0 < xTemplateID) Then
                            If (EkFunctions.DoesKeyExist(ContentToCopy, "MultiTemplateID")) Then
                                ContentToCopy.Remove("MultiTemplateID")
                            End If

                            ContentToCopy.Add(xTemplateID, "MultiTemplateID", Nothing, Nothing)
                        End If
                        If (False = sameXml) AndAlso (0 < xXmlID) Then
                            If (EkFunctions.DoesKeyExist(ContentToCopy, "MultiXmlID")) Then
                                ContentToCopy.Remove("MultiXmlID")
                            End If

                            ContentToCopy.Add(xXmlID, "MultiXmlID", Nothing, Nothing)
                        End If

                        ' Check to see if the folder's inherited from another folder. If the folder IS inheriting from another folder
                        ' then set the new content's inherited from id to the ID of the folder inherited from.  Of course we only
                        ' need this for when the content is being copied to a new folder.  Could take a performance hit.  Trying to fix
                        ' bug that happens on the widget.
                        '
                        Dim targetFolderInfo As Collection = refContent.GetFolderInfov2_0(targetFolderID, True, False, False)
                        If (CBool(ContentToCopy("Inherited"))) Then
                            ContentToCopy.Remove("InheritedFrom")
                            If (CBool(targetFolderInfo("Inherited"))) Then
                                ContentToCopy.Add(targetFolderInfo("InheritedFrom"), "InheritedFrom", Nothing, Nothing)
                            Else
                                ContentToCopy.Add(targetFolderInfo("FolderID"), "InheritedFrom", Nothing, Nothing)
                            End If
                        End If

                        ' When the target folder reports PrivateContent, its value replaces the
                        ' source's value on the copy.
                        If EkFunctions.DoesKeyExist(targetFolderInfo, "PrivateContent") Then
                            If (EkFunctions.DoesKeyExist(ContentToCopy, "PrivateContent")) Then
                                ContentToCopy.Remove("PrivateContent")
                            End If

                            ContentToCopy.Add(targetFolderInfo("PrivateContent"), "PrivateContent", Nothing, Nothing)
                        End If

                        targetFolderInfo = Nothing

                        ContentToCopy.Add(sourceContentID, "CopyContentFromId")
                        newContentID = Me.AddNewContentv2_0(ContentToCopy)

                        ' If the content is a form then, copy all of the form data to the new form
                        ''
                        If ((ContentToCopy("ContentType") = EkEnumeration.CMSContentType.Forms) Or (ContentToCopy("ContentType") = EkEnumeration.CMSContentType.Forms)) Then
                            refContent.CloneForm(sourceContentID, newContentID)
                        End If
                        If ContentToCopy("XmlConfiguration").Count Then
                            AdditionalEventDataCollection = New Collection()
                            AdditionalEventDataCollection.Add(newContentID, "ContentID", Nothing, Nothing)
                            AdditionalEventDataCollection.Add(ContentToCopy("XmlInherited"), "XmlInherited", Nothing, Nothing)
                            AdditionalEventDataCollection.Add(ContentToCopy("XmlConfiguration")("CollectionID"), "CollectionID", Nothing, Nothing)
                            AdditionalEventDataCollection.Add(ContentToCopy("IsSearchable"), "IsSearchable", Nothing, Nothing)
                            Me.UpdateContentProperties(AdditionalEventDataCollection)
                            AdditionalEventDataCollection = Nothing
                        End If

                        CheckIn(newContentID, "")

                        If (SetPublished) Then
                            Me.SubmitForPublicationv2_0(newContentID, targetFolderID, "")
                        End If

                        ' For subtype 2, the source's calendar event data is read, re-pointed at
                        ' the new id and target folder, and stored for the copy.
                        If (contentSubType = 2) Then
                            Dim eventApi As Jallavik.Cms.Common.Calendar.IWebEventManager = ObjectFactory.GetWebEventManager(m_RequestInfo)
                            Dim calWebEvent As Jallavik.Cms.Common.Calendar.WebEventData = eventApi.GetItem(sourceContentID)
                            calWebEvent.Id = newContentID
                            calWebEvent.FolderId = targetFolderID
                            eventApi.AddAdditionalEventData(calWebEvent)
                        End If


                        If (0 < xTemplateID) Then
                            If (sameTemplate) Then
                                refContent.CreateMulticonfigEntry(newContentID, targetFolderID, CInt(contentLanguage), xTemplateID, xXmlID)
                            End If
                            _xmlIndexer.IndexDoc(newContentID, False)
                        End If

                        ' The asset thumbnail is copied after the add, check-in and indexing have
                        ' finished.
                        CopyAssetImageThumbnail(sourceContentID, newContentID)

                    End If

                End If

                ' The after hook runs for every item, including skipped empty ones. For those, it
                ' gets the previous pass's new id, or 0.
                OnAfterCopyContent(sourceContentID, newContentID, CInt(contentLanguage))

            Next idx

        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw ex

        Catch ex As Exception
            Throw New Exception(ex.Message + "[EkContent][CopyContentByID]")

        Finally
            ' Reset language to user's contextual/default content language.
            m_RequestInfo.ContentLanguage = CInt(defaultLanguage)

            ' Same as the other loop: the id of the last item processed is returned, and it stays
            ' 0 when nothing was added.
            CopyCommunityDocument = newContentID

            AdditionalEventDataCollection = Nothing
            refContent = Nothing
            _xmlIndexer = Nothing

        End Try
    End Function

#End Region

End Class
