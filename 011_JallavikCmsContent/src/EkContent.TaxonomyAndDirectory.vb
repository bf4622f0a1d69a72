' Taxonomy (category) and directory operations for EkContent, each carried out by a fresh
' EkContentRW data-layer object built from m_RequestInfo, with one user lookup going through
' EkUserRW instead. The write methods wrap the data call between OnBefore and OnAfter event hooks.
' Because the after-hook sits after the data call in the same Try block, it only runs if the write
' did not throw. Every method catches any exception and hands it to EkException.ThrowException.
' Several overloads here feed default values (language 0 or -1, object type 0, directory 0) into a
' fuller overload and add nothing else.
#Region "Imports"
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Enums
Imports Jallavik.Cms.Interfaces.Context
Imports HS = Jallavik.Cms.Workarea.HelpersSource
Imports Jallavik.Cms.Utilities.Html
Imports System.Linq
Imports Jallavik.Cms.Services
Imports Jallavik.Cms.Search

Imports Newtonsoft.Json
#End Region

Partial Public Class EkContent
    Implements DataIO.IPermission


#Region "Taxonomy GetAllAssigned Methods"



    ''' <summary>
    ''' Retrieves all category folders assigned for the given request.
    ''' </summary>
    ''' <returns>Array of TaxonomyFolderSyncData objects</returns>
    ''' <remarks></remarks>
    Public Function GetAllAssignedCategoryFolder(ByVal request As TaxonomyBaseRequest) As TaxonomyFolderSyncData()
        ' Starts as Nothing, so Nothing is what comes back if the data call fails and
        ' EkException.ThrowException returns instead of throwing; the other query methods below
        ' follow the same pattern.
        Dim retData As TaxonomyFolderSyncData() = Nothing
        Try
            ' A new EkContentRW is created for this single call and then dropped, so no data-layer
            ' instance is shared between methods in this file.
            retData = (New EkContentRW(m_RequestInfo)).GetAllAssignedCategoryFolder(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function

#End Region

#Region "Taxonomy GetAll Methods"

    ''' <summary>
    ''' Reads all subcategories of given id
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadAllSubCategories(ByVal request As TaxonomyRequest) As TaxonomyBaseData()
        Dim retData As TaxonomyBaseData() = Nothing
        Try
            ' The data-layer method name is spelled ReadAllSUbCategories and must be called
            ' exactly that way.
            retData = (New EkContentRW(m_RequestInfo)).ReadAllSUbCategories(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    ''' <summary>
    ''' Gets the taxonomies assigned to the given folder.
    ''' </summary>
    ''' <param name="FolderId">A folder id</param>
    ''' <returns>An array of taxonomy data</returns>
    ''' <remarks></remarks>
    Public Function GetAllFolderTaxonomy(ByVal FolderId As Long) As TaxonomyBaseData()
        Dim retData As TaxonomyBaseData() = Nothing
        Try
            ' Passes the folder id straight through with no range check, so zero or negative ids
            ' are left to the data layer to handle.
            retData = (New EkContentRW(m_RequestInfo)).GetAllFolderTaxonomy(FolderId)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function

#End Region

#Region "Taxonomy Add Methods"
    Public Function CreateTaxonomy(ByVal request As TaxonomyData) As Long
        Dim RetVal As Long = 0
        Try

            ' Validation runs before any hook or write, so invalid data never reaches
            ' OnBeforeAddTaxonomy or the database. The CmsException carries every validation
            ' message joined together and then goes through the same catch as other failures.
            Dim validationResult As Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults = request.Validate()
            If Not validationResult.IsValid Then
                Throw New Common.CmsException(Common.EkFunctions.GetAllValidationMessages(validationResult))
            End If

            OnBeforeAddTaxonomy(request)

            RetVal = (New EkContentRW(m_RequestInfo)).CreateTaxonomy(request)
            ' Copies the id produced by the data layer into the request, so OnAfterAddTaxonomy
            ' receives the request with its new id.
            request.Id = RetVal

            OnAfterAddTaxonomy(request)

        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return RetVal

    End Function
    Public Sub AddTaxonomyItem(ByVal request As TaxonomyRequest)
        Try
            ' The order is before-hook, write, after-hook. If the write throws, the after-hook is
            ' skipped, so handlers never see an assignment that failed.
            OnBeforeAssignTaxonomyItem(request)
            Call (New EkContentRW(m_RequestInfo)).AddTaxonomyItem(request)
            OnAfterAssignTaxonomyItem(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub AddTaxonomyItem(ByVal request As TaxonomyContentRequest)
        ' Uses the request-wide ForceApplyDefaultTaxonomy setting as the default for the flag
        ' passed on to UpdateTaxonomyItem.
        AddTaxonomyItem(request, m_requestInfo.ForceApplyDefaultTaxonomy)
    End Sub
    Public Sub AddTaxonomyItem(ByVal request As TaxonomyContentRequest, forceApplyDefaultTaxonomy As Boolean)
        Try
            ' Gather a list of the current tax folder assignments before we modify them so we can resync the search index.
            Dim queueIt As New List(Of TaxonomyRequest)()

            ' For example, a TaxonomyList of "12,abc,7" yields the ids 12 and 7 and skips "abc".
            ' An empty list splits into one empty element that fails to parse, so no hooks fire.
            Dim taxArr = request.TaxonomyList.Split(","c)
            Dim taxId As Long = Nothing
            For i = 0 To taxArr.Length - 1
                If Long.TryParse(taxArr(i), taxId) Then
                    ' Here TaxonomyIdList holds the content id, not taxonomy ids. Each queued
                    ' request pairs one taxonomy id with that content id, the Content item type
                    ' and the request's language.
                    Dim taxRequest = New TaxonomyRequest() With {.TaxonomyIdList = CStr(request.ContentId)}
                    taxRequest.TaxonomyId = taxId
                    taxRequest.TaxonomyItemType = TaxonomyItemType.Content
                    ' taxReq refers to the same object as taxRequest, so setting the language on
                    ' it also changes taxRequest.
                    Dim taxReq = taxRequest
                    taxReq.TaxonomyLanguage = request.LanguageId
                    queueIt.Add(taxReq)
                    ' Every before-hook fires, one per parsed id, before either write below
                    ' happens.
                    OnBeforeAssignTaxonomyItem(taxReq)
                End If
            Next

            Dim editor = New EkContentRW(m_RequestInfo)
            ' The unfiltered TaxonomyList string is written as-is, including any pieces that
            ' failed to parse above. The content id is sent as a one-item list.
            editor.AddDirectoryItem(request.TaxonomyList, request.ContentId.ToString(), TaxonomyItemType.Content)
            ' A FolderID of -1 skips the folder-based taxonomy update. Any other value, including
            ' 0, is converted to Int64 and applied with the chosen force flag.
            If (request.FolderID <> -1) Then
                editor.UpdateTaxonomyItem(Convert.ToInt64(request.ContentId), Convert.ToInt64(request.FolderID), forceApplyDefaultTaxonomy)
            End If

            ' These after-hooks run only if both writes succeeded, one for each request queued in
            ' the first loop.
            For Each item In queueIt
                OnAfterAssignTaxonomyItem(item)
            Next
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

#Region "Taxonomy Update Methods"

    ''' <summary>
    ''' Adds a synchronized folder to a taxonomy
    ''' </summary>
    ''' <param name="request"></param>
    ''' <remarks></remarks>
    Public Sub AddTaxonomySyncFolder(ByVal request As TaxonomySyncRequest)
        Try
            ' A sync-folder request goes through the same assign hooks as a single taxonomy item.
            OnBeforeAssignTaxonomyItem(request)
            Call (New EkContentRW(m_RequestInfo)).AddTaxonomySyncFolder(request)
            OnAfterAssignTaxonomyItem(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub UpdateTaxonomy(ByVal request As TaxonomyData)
        Try
            OnBeforeUpdateTaxonomy(request)
            Call (New EkContentRW(m_RequestInfo)).UpdateTaxonomy(request)
            OnAfterUpdateTaxonomy(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub UpdateTaxonomyVisible(ByVal TaxonomyId As Long, ByVal LanguageId As Integer, ByVal Visible As Boolean)
        Try
            ' Visibility changes fire no before or after hooks, unlike UpdateTaxonomy above.
            Call (New EkContentRW(m_RequestInfo)).UpdateTaxonomyVisible(TaxonomyId, LanguageId, Visible)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub ReOrderTaxonomyItems(ByVal request As TaxonomyRequest)
        Try
            ' False is the only difference from ReOrderAllLanguageTaxonomyItems, which passes True
            ' to the same data-layer method.
            Call (New EkContentRW(m_RequestInfo)).ReOrderTaxonomyItems(request, False)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub ReOrderAllLanguageTaxonomyItems(ByVal request As TaxonomyRequest)
        Try
            Call (New EkContentRW(m_RequestInfo)).ReOrderTaxonomyItems(request, True)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub ReOrderCategories(ByVal request As TaxonomyRequest)
        Try
            ' Same split as the item reorder pair: this method passes False and
            ' ReOrderAllLanguageCategories passes True.
            Call (New EkContentRW(m_RequestInfo)).ReOrderCategories(request, False)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub ReOrderAllLanguageCategories(ByVal request As TaxonomyRequest)
        Try
            Call (New EkContentRW(m_RequestInfo)).ReOrderCategories(request, True)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

#Region "Taxonomy Remove Methods"

    Public Sub DeleteTaxonomy(ByVal request As TaxonomyRequest)
        ' Stays -1 unless the lookup below finds a community folder. Only a positive value
        ' triggers the folder cleanup.
        Dim commuFolderFlag As Long = -1
        Dim cFolderData As Collection

        cFolderData = New Collection()

        Try
            OnBeforeDeleteTaxonomy(request.TaxonomyId, request.TaxonomyLanguage)
            Dim contentEditor As New EkContentRW(m_RequestInfo)
            ' The community folder is read before DeleteTaxonomy runs, while the taxonomy record
            ' still exists to be looked up.
            commuFolderFlag = contentEditor.GetTaxonomyCommunityFolder(request.TaxonomyId)

            contentEditor.DeleteTaxonomy(request)

            If (commuFolderFlag > 0) Then
                cFolderData.Add(commuFolderFlag, "FolderID")
                cFolderData.Add(ASM.AssetConfig.ActionToPerform.Delete_Jallavik_Communities_Folder, "ActionToPerform")
                Dim FolderCleanUpMailToAdmin As New EkContentRW(m_RequestInfo)
                Dim internalAdminId As Long = EkConstants.InternalAdmin
                ' The community folder is deleted recursively under the internal admin id, not the
                ' current user's id.
                DeleteContentFolderRecursionv2_0(internalAdminId, commuFolderFlag)
            End If
            ' The after-hook fires only once the taxonomy delete and any folder cleanup have both
            ' finished without an exception.
            OnAfterDeleteTaxonomy(request.TaxonomyId, request.TaxonomyLanguage)

        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub



    Public Sub RemoveTaxonomyItem(ByVal request As TaxonomyRequest)
        Try
            ' Removal is wrapped in its own before and after hooks, with the after-hook skipped if
            ' the data call throws.
            OnBeforeRemoveTaxonomyItem(request)
            Call (New EkContentRW(m_RequestInfo)).RemoveTaxonomyItem(request)
            OnAfterRemoveTaxonomyItem(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Taxonomy Import Methods"
    Public Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String, ByVal Config As List(Of EkEnumeration.TaxonomyType)) As Long
        Dim RetVal As Long = 0
        Dim configidlist As String = String.Empty

        Try
            ' The two-argument overload returns -1 unless the import succeeds. If it throws,
            ' the catch below passes the exception on and the config update is never attempted.
            RetVal = ImportTaxonomy(TaxonomyXml, Title)
            ' A null or empty Config leaves configidlist empty, so UpdateTaxonomyConfig is not
            ' called and only the import happens.
            If (Not Config Is Nothing AndAlso Config.Count > 0) Then
                For icnt As Integer = 0 To Config.Count - 1
                    ' Concatenating an enum writes its underlying number. For example, members
                    ' with values 0 and 2 build "0,2,", and the TrimEnd below turns that into
                    ' "0,2".
                    configidlist = configidlist & Config(icnt) & ","
                Next

            End If
            If (Not String.IsNullOrEmpty(configidlist)) Then
                configidlist = configidlist.TrimEnd(","c)
                ' Whatever id the import returned is used here, so the configuration is tied to
                ' that value.
                UpdateTaxonomyConfig(RetVal, configidlist)
            End If
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return RetVal

    End Function
    Public Function ImportTaxonomyCollection(ByVal TaxonomyXml As String, ByVal Title As String, ByVal Config As List(Of EkEnumeration.TaxonomyType)) As Long
        Dim RetVal As Long = 0
        Dim configidlist As String = String.Empty

        Try
            ' Same flow as ImportTaxonomy above, but the import goes through the collection
            ' variant of the data call.
            RetVal = ImportTaxonomyCollection(TaxonomyXml, Title)
            If (Not Config Is Nothing AndAlso Config.Count > 0) Then
                For icnt As Integer = 0 To Config.Count - 1
                    configidlist = configidlist & Config(icnt) & ","
                Next

            End If
            If (Not String.IsNullOrEmpty(configidlist)) Then
                configidlist = configidlist.TrimEnd(","c)
                UpdateTaxonomyConfig(RetVal, configidlist)
            End If
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return RetVal

    End Function

    Public Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String) As Long
        ' Starts at -1, so -1 is returned unless the data-layer import assigns a value.
        Dim RetVal As Long = -1
        Try
            RetVal = (New EkContentRW(m_RequestInfo)).ImportTaxonomy(TaxonomyXml, Title)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return RetVal
    End Function
    Public Function ImportTaxonomyCollection(ByVal TaxonomyXml As String, ByVal Title As String) As Long
        Dim RetVal As Long = -1
        Try
            RetVal = (New EkContentRW(m_RequestInfo)).ImportTaxonomyCollection(TaxonomyXml, Title)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return RetVal
    End Function
#End Region

#Region "Taxonomy Clone and Move Methods"

    Public Function CloneTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal LanguageId As Integer, ByVal Depth As Integer, ByVal WithItems As Boolean, ByVal DeleteSource As Boolean) As Long
        Dim RetVal As Long = -1
        Try
            ' The before-hook receives the DeleteSource flag, so handlers can tell a copy from a
            ' copy that removes its source.
            OnBeforeCopyTaxonomy(sourceId, destinationId, LanguageId, DeleteSource)
            RetVal = (New EkContentRW(m_RequestInfo)).CloneTaxonomy(sourceId, destinationId, LanguageId, Depth, WithItems, DeleteSource)
            ' The after-hook fires only for a non-negative result and receives the new id in place
            ' of the destination id.
            If RetVal > -1 Then
                OnAfterCopyTaxonomy(sourceId, RetVal, LanguageId, DeleteSource)
            End If
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return RetVal
    End Function
    Public Sub MoveTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal moveItems As Boolean)
        ' Passing 0 as the language makes the fuller overload fall back to the request's content
        ' language.
        MoveTaxonomy(sourceId, destinationId, moveItems, 0)
    End Sub
    Public Sub MoveTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal moveItems As Boolean, ByVal LanguageId As Integer)
        Try
            ' A language of 0 means "use the current content language" from m_requestInfo.
            If LanguageId.Equals(0) Then
                LanguageId = m_requestInfo.ContentLanguage
            End If
            ' A move is reported through the copy hooks with DeleteSource set to True.
            OnBeforeCopyTaxonomy(sourceId, destinationId, LanguageId, True)
            Call (New EkContentRW(m_RequestInfo)).MoveTaxonomy(sourceId, destinationId, moveItems)
            ' The data-layer move returns no new id, so the after-hook is given 0 where
            ' CloneTaxonomy passes the new id.
            OnAfterCopyTaxonomy(sourceId, 0, LanguageId, True)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

#Region "Taxonomy Folder Sync"
    Public Sub RemoveTaxonomyFolder(ByVal request As TaxonomySyncRequest)
        Try
            ' Removing a synced folder uses the same remove hooks as removing a single taxonomy
            ' item.
            OnBeforeRemoveTaxonomyItem(request)
            Call (New EkContentRW(m_RequestInfo)).RemoveTaxonomyFolder(request)
            OnAfterRemoveTaxonomyItem(request)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

#Region "Taxonomy Disable Node items"

    Public Function ReadDisableNodeList(ByVal ContentId As Long) As String
        Dim retData As String = ""
        Try
            ' Object type 0 is the default this single-argument overload supplies.
            retData = (New EkContentRW(m_RequestInfo)).ReadDisableNodeList(ContentId, 0)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return (retData)
    End Function
    Public Function ReadDisableNodeList(ByVal objectId As Long, ByVal objectType As Integer) As String
        Try
            Return (New EkContentRW(m_RequestInfo)).ReadDisableNodeList(objectId, objectType)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
            ' This Return only runs if EkException.ThrowException returns instead of throwing; it
            ' gives the caller an empty string.
            Return String.Empty
        End Try
    End Function
#End Region

#Region "Taxonomy Configuaration"
    ''' <summary>
    ''' To update the taxonomy configuration
    ''' </summary>
    ''' <param name="taxonomyId">ID of Taxonomy</param>
    ''' <param name="configList"> List of configuration type</param>
    ''' <remarks></remarks>
    Public Sub UpdateTaxonomyConfig(ByVal taxonomyId As Long, ByVal configList As String)
        Try
            ' No hooks fire here. ImportTaxonomy and ImportTaxonomyCollection call this after a
            ' successful import when a config list was built.
            Call (New EkContentRW(m_RequestInfo)).UpdateTaxonomyConfig(taxonomyId, configList)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Function GetAllConfigIdListByTaxonomy(ByVal taxonomyId As Long) As List(Of Integer)
        Dim retData As New List(Of Integer)
        Try
            ' Passes -1 as the language to the two-argument overload.
            retData = GetAllConfigIdListByTaxonomy(taxonomyId, -1)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    Public Function GetAllConfigIdListByTaxonomy(ByVal taxonomyId As Long, ByVal languageId As Integer) As List(Of Integer)
        Dim retData As New List(Of Integer)
        Try
            retData = (New EkContentRW(m_RequestInfo)).GetAllConfigIdListByTaxonomy(taxonomyId, languageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    Public Function GetAllTaxonomyByConfig(ByVal configId As TaxonomyType) As TaxonomyBaseData()
        Dim retData As TaxonomyBaseData() = Nothing
        Try
            retData = (New EkContentRW(m_RequestInfo)).GetAllTaxonomyByConfig(configId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    Public Sub ValidateMetaDataAndTaxonomy(ByVal folderId As Long, ByVal contentId As Long, ByVal languageId As Integer, ByRef metaRequired As Boolean, ByRef categoryRequred As Boolean)
        Try
            ' metaRequired and categoryRequred are ByRef and are passed ByRef to the data layer,
            ' which sets them; this method adds nothing to their values.
            Call (New EkContentRW(m_RequestInfo)).ValidateMetaDataAndTaxonomy(folderId, contentId, languageId, metaRequired, categoryRequred)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub ValidateMetaDataTaxonomyAndAlias(ByVal folderId As Long, ByVal contentId As Long, ByVal languageId As Integer, ByRef metaRequired As Boolean, ByRef categoryRequred As Boolean, ByRef aliasRequired As Boolean)
        Try
            ' Same as ValidateMetaDataAndTaxonomy, with aliasRequired as an extra ByRef output
            ' filled by the data layer.
            Call (New EkContentRW(m_RequestInfo)).ValidateMetaDataTaxonomyAndAlias(folderId, contentId, languageId, metaRequired, categoryRequred, aliasRequired)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Function GetCmsGroupForCommunityGroup(ByVal communityGroupId As Long) As Long
        Dim retVal As Long
        Try
            ' Uses EkUserRW rather than EkContentRW. retVal is Long, so it stays 0 if the lookup
            ' throws and ThrowException returns.
            retVal = (New EkUserRW(m_RequestInfo)).GetCmsGroupForCommunityGroup(communityGroupId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retVal
    End Function


#End Region

#Region "Directory Methods"
    Public Function LoadDirectory(ByRef request As DirectoryUserRequest) As DirectoryAdvancedUserData
        Try
            Return (New EkContentRW(m_RequestInfo)).LoadDirectory(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Sub AddDirectoryItem(ByVal DirectoryId As Long, ByVal ItemId As Long, ByVal UserId As Long, ByVal BookMark As CommunityType)
        Try
            Dim rw As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Passes the directory, item, user and bookmark type straight through; unlike the
            ' three-argument overload below, it fires no friend hook.
            rw.AddDirectoryItem(DirectoryId, ItemId, UserId, BookMark)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub AddDirectoryItem(ByVal DirectoryList As String, ByVal ItemList As String, ByVal ItemType As TaxonomyItemType)
        Try
            Dim rw As EkContentRW = New EkContentRW(m_RequestInfo)
            rw.AddDirectoryItem(DirectoryList, ItemList, ItemType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub AddDirectoryItem(ByVal DirectoryId As Long, ByVal ItemId As Long, ByVal ItemType As TaxonomyItemType)
        Try
            Dim rw As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Single ids are turned into strings so they go through the same list-based data call
            ' as comma-separated lists.
            rw.AddDirectoryItem(System.Convert.ToString(DirectoryId), System.Convert.ToString(ItemId), ItemType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub AddDirectoryItem(ByVal DirectoryList As String, ByVal ItemList As String, ByVal dirType As TaxonomyType, ByVal itemType As TaxonomyItemType)
        Try
            Dim rw As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Adds the directory type to the list form; the strings are passed on without being
            ' parsed here.
            rw.AddDirectoryItem(DirectoryList, ItemList, dirType, itemType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub AddDirectoryItem(ByVal ItemId As Long, ByVal UserId As Long, ByVal BookMark As CommunityType)
        Try
            Dim rw As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Directory id 0 is passed, so the data layer resolves the directory from the user and
            ' bookmark type.
            rw.AddDirectoryItem(0, ItemId, UserId, BookMark)
            ' Only a Friend bookmark fires OnAfterFriendAdd, and only after the directory write
            ' succeeds.
            If BookMark = EkEnumeration.CommunityType.Friend Then
                OnAfterFriendAdd(UserId, ItemId)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Function GetAllAssignedDirectory(ByVal itemid As Long, ByVal itemtype As TaxonomyItemType) As DirectoryData()

        Try
            ' Returns whatever array the data layer gives back; on the failure path it returns
            ' Nothing.
            Return (New EkContentRW(m_RequestInfo)).GetAllAssignedDirectory(itemid, itemtype)

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function GetAllDirectoryUser(ByRef request As DirectoryRequest) As DirectoryUserData()
        Try
            ' The request is passed on ByRef, exactly as this method received it.
            Return (New EkContentRW(m_RequestInfo)).GetAllDirectoryUser(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function GetAllDirectoryContent(ByRef request As DirectoryRequest) As DirectoryContentData()
        Try
            Return (New EkContentRW(m_RequestInfo)).GetAllDirectoryContent(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function GetAllUnAssignedDirectoryContent(ByRef request As DirectoryBaseRequest) As DirectoryContentData()
        Try
            ' On failure this returns Nothing rather than an empty array, so callers must check
            ' for Nothing.
            Return (New EkContentRW(m_RequestInfo)).GetAllUnAssignedDirectoryContent(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function GetAllUnAssignedDirectoryUser(ByRef request As DirectoryBaseRequest) As DirectoryUserData()
        Try
            Return (New EkContentRW(m_RequestInfo)).GetAllUnAssignedDirectoryUser(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function GetAllDirItemIds(ByVal DirectoryId As Long, ByVal ItemType As TaxonomyItemType) As Long()
        Try
            Return (New EkContentRW(m_RequestInfo)).GetAllDirItemIds(DirectoryId, ItemType)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Unlike the other directory queries, the failure path returns an empty array, not
            ' Nothing, so callers can loop over the result without a null check.
            Return New System.Collections.Generic.List(Of Long)().ToArray()
        End Try
    End Function
#End Region

End Class
