' Provides the EkContent operations for favorite links, content flag entries and flag definitions,
' distribution links between content items, cached URL alias managers, taxonomy synchronization,
' content queries, HTML-to-XHTML conversion and attribute rewriting in markup. Nearly every method
' builds a new EkContentRW from the request info on each call and forwards its arguments. Most
' methods pass any exception to EkException.ThrowException and then return a default value. The
' distribution methods and the content list queries have no handler, and IsSynchronizedTaxonomy
' swallows failures. Flag definitions are saved before their items, because each item needs the
' definition's ID.
#Region "Imports"
Option Strict On
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO.StringReader
Imports System.Xml.XPath
Imports System.Web
Imports System.Web.Caching
Imports System.Collections.Generic
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Internal.DataIO
Imports Jallavik.Cms.Search.Expressions
Imports Jallavik.Cms.Search.QueryOptions
Imports Jallavik.Cms.Search.QueryResults
Imports Jallavik.Cms.Interfaces
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Events
Imports TidyNet
Imports HtmlAgilityPack
Imports Jallavik.Cms.Framework.ApplicationFramework
Imports System.Linq
Imports Jallavik.Cms.Framework
Imports Ekcs = Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Settings.UrlAliasing
Imports Jallavik.Cms.Settings.UrlAliasing.DataObjects

#End Region 'Imports  
Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Favorite Links"

    ''' <summary>
    ''' Looks up one favorite link by its ID. If EkException.ThrowException returns instead of
    ''' throwing, the caller gets Nothing.
    ''' </summary>
    Public Function GetFavoriteLink(ByVal favoriteId As Int64) As UriFavorite
        Try
            Dim objData As EkContentRW = New EkContentRW(Me.m_RequestInfo)
            Return objData.GetFavoriteLink(favoriteId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' linkCount and request are passed ByRef, so any values EkContentRW assigns to them are
    ''' visible to the caller.
    ''' </summary>
    Public Function GetAllFavoriteLink(ByVal userId As Int64, ByVal directoryId As Int64, ByRef linkCount As Int32, ByRef request As SortRequest) As List(Of UriFavorite)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetAllFavoriteLink(userId, directoryId, linkCount, request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' On the failure path this returns an empty list rather than Nothing, so callers can
            ' loop over the result without a null check. The same holds for the other two
            ' overloads.
            Return New List(Of UriFavorite)()
        End Try
    End Function

    ''' <summary>
    ''' This overload takes no directory ID and no link count. The sort request is still passed
    ''' ByRef.
    ''' </summary>
    Public Function GetAllFavoriteLink(ByVal userId As Int64, ByRef request As SortRequest) As List(Of UriFavorite)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetAllFavoriteLink(userId, request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New List(Of UriFavorite)()
        End Try
    End Function

    Public Function GetAllFavoriteLink(ByVal userId As Int64, ByVal directoryId As Int64, ByRef request As SortRequest) As List(Of UriFavorite)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetAllFavoriteLink(userId, directoryId, request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New List(Of UriFavorite)()
        End Try
    End Function

#End Region

#Region "Flags"
    ''' <summary>
    ''' Links an existing flag to a content item. Nothing is returned, so failures surface only
    ''' through EkException.ThrowException.
    ''' </summary>
    Public Sub AssignFlagToContent(ByVal contentid As Int64, ByVal flagid As Int64)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            objData.AssignFlagToContent(contentid, flagid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The date range is forwarded without checking it here. Ordering startDate before endDate is
    ''' left to the caller.
    ''' </summary>
    Public Sub PurgeFlagEntries(ByVal objectid As Int64, ByVal startDate As Date, ByVal endDate As Date)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            objData.PurgeFlagEntries(objectid, startDate, endDate)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' UpdateContentFlag also routes through this method after converting its ContentFlagData.
    ''' </summary>
    Public Sub UpdateFlagObject(ByVal objectFlag As ObjectFlagData)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            objData.UpdateFlagObject(objectFlag)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The ID passed here is a flag entry ID. DeleteContentFlag forwards its flag_id here
    ''' unchanged.
    ''' </summary>
    Public Sub RemoveFlagObject(ByVal flagentryid As Int64)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            objData.RemoveFlagObject(flagentryid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Function GetContentFlagData(ByVal contentid As Int64, ByVal userid As Int64, ByVal visitorid As String) As ContentFlagData
        ' Starts as Nothing, so a failed lookup returns Nothing if the exception handler does not
        ' throw.
        Dim cdResult As ContentFlagData = Nothing
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            cdResult = objData.GetContentFlagData(contentid, userid, visitorid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cdResult
    End Function
    ''' <summary>
    ''' Same as the overload above, plus a language ID for the flag data.
    ''' </summary>
    Public Function GetContentFlagData(ByVal contentid As Int64, ByVal userid As Int64, ByVal visitorid As String, ByVal languageid As Integer) As ContentFlagData
        Dim cdResult As ContentFlagData = Nothing
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            cdResult = objData.GetContentFlagData(contentid, userid, visitorid, languageid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cdResult
    End Function

    ''' <summary>
    ''' GetContentFlag is a thin alias for this method, so its flag_id is treated as an entry ID.
    ''' </summary>
    Public Function GetFlagDataById(ByVal entryid As Int64) As ContentFlagData
        Dim cdResult As ContentFlagData = Nothing
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            cdResult = objData.GetFlagDataById(entryid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cdResult
    End Function

    ''' <summary>
    ''' request is ByRef, so changes EkContentRW makes to it are visible to the caller.
    ''' </summary>
    Public Function GetAllFlagEntries(ByRef request As FlagRequest) As ContentFlagData()
        Dim cdResult As ContentFlagData() = Nothing
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            cdResult = objData.GetAllFlagEntries(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cdResult
    End Function
    Public Function AddFlagObject(ByVal objectFlag As ObjectFlagData) As Int64
        ' Starts at 0, which is what callers receive as the new entry ID if the add fails and the
        ' handler returns.
        Dim lResult As Int64 = 0
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            lResult = objData.AddFlagObject(objectFlag)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return lResult
    End Function
    Public Function TaxonomyExistsOnFolder(ByVal folder_id As Long) As Boolean
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.TaxonomyExistsOnFolder(folder_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        End Try
    End Function
    Public Function GetDefaultFolderFlagDef(ByVal folderid As Int64) As FolderFlagDefData
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetDefaultFolderFlagDef(folderid)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 on the failure path. GetUserForBlog performs the lookup in the other direction.
    ''' </summary>
    Public Function GetUserBlog(ByVal UserId As Long) As Long
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetUserBlog(UserId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return 0
        End Try
    End Function
    Public Function GetUserForBlog(ByVal blogId As Long) As Long
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetUserForBlog(blogId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return 0
        End Try
    End Function
    Public Function GetFlaggedRank(ByVal ObjectId As Int64) As FlaggedRankData()
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.GetFlaggedRank(ObjectId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Implements the IPermission lookup by delegating to GetFlagDataById.
    ''' </summary>
    Public Function GetContentFlag(ByVal flag_id As Long) As ContentFlagData Implements IPermission.GetContentFlag
        Return GetFlagDataById(flag_id)
    End Function
    Public Sub DeleteContentFlag(ByVal flag_id As Long) Implements IPermission.DeleteContentFlag
        RemoveFlagObject(flag_id)
    End Sub
    ''' <summary>
    ''' Converts ContentFlagData into ObjectFlagData. cfFlag.Id becomes ObjectId, FlagDefinition.ID
    ''' becomes FlagId, and cfFlag.FlagId becomes FlagItemId. FlagDefinition must therefore be set
    ''' whenever EntryId is positive.
    ''' </summary>
    Public Function UpdateContentFlag(ByVal cfFlag As ContentFlagData) As ContentFlagData Implements IPermission.UpdateContentFlag
        Dim ofData As ObjectFlagData
        ' Only existing entries are updated. With EntryId 0, nothing is saved and a fresh, default
        ' ContentFlagData is returned.
        If cfFlag.EntryId > 0 Then
            ofData = New ObjectFlagData
            ofData.FlagEntryId = cfFlag.EntryId
            ofData.ObjectId = cfFlag.Id
            ofData.ObjectLanguageId = cfFlag.LanguageId
            ' The object type is not taken from cfFlag. It is always sent as Undefined.
            ofData.ObjectType = EkEnumeration.CMSObjectTypes.Undefined
            ofData.FlagId = cfFlag.FlagDefinition.ID
            ofData.FlagItemId = cfFlag.FlagId
            ofData.FlagComment = cfFlag.FlagComment
            Call UpdateFlagObject(ofData)
            ' Returns the caller's object as passed in, not a record reloaded after the save.
            Return cfFlag
        Else
            Return New ContentFlagData
        End If
    End Function

    ''' <summary>
    ''' Requires a name. The definition is saved first, and the returned object, with its ID,
    ''' replaces fdFlagSet. Each named item is then stamped with that ID and saved.
    ''' </summary>
    Public Function AddFlaggingDefinition(ByVal fdFlagSet As FlagDefData) As FlagDefData
        Try
            If Not String.IsNullOrEmpty(fdFlagSet.Name) Then
                Dim objData As New EkContentRW(Me.m_RequestInfo)
                fdFlagSet = objData.AddEditFlaggingDefinition(fdFlagSet)
                ' Items is read directly, so it must not be Nothing.
                If fdFlagSet.Items.Length > 0 Then
                    For i = 0 To (fdFlagSet.Items.Length - 1)
                        ' Unnamed items are skipped and stay in the array unsaved.
                        If Not String.IsNullOrEmpty(fdFlagSet.Items(i).Name) Then
                            fdFlagSet.Items(i).FlagDefinitionID = fdFlagSet.ID
                            fdFlagSet.Items(i) = objData.AddEditFlaggingItem(fdFlagSet.Items(i))
                        End If
                    Next
                End If
            Else
                ' This throw is caught by this method's own Catch and handed to
                ' EkException.ThrowException like any other failure.
                Throw New Exception("Flag definition name missing.")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' On the failure path this returns whatever fdFlagSet held when the error occurred, which
        ' may be partly saved.
        Return fdFlagSet
    End Function
    ''' <summary>
    ''' Runs only for an existing definition (ID &gt; 0). It saves the definition and every item,
    ''' records each saved item's ID, and then calls DeleteFlaggingItems with those IDs and the
    ''' definition ID.
    ''' </summary>
    Public Function UpdateFlaggingDefinition(ByVal fdFlagSet As FlagDefData) As FlagDefData
        ' Starts as a zero-length array, so DeleteFlaggingItems gets an empty array rather than
        ' Nothing when the definition has no items.
        Dim itemIds() As Long = CType(Array.CreateInstance(GetType(System.Int64), 0), Long())
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            If fdFlagSet.ID > 0 Then
                fdFlagSet = objData.AddEditFlaggingDefinition(fdFlagSet)
                If fdFlagSet.Items.Length > 0 Then
                    ' ReDim to Length - 1 gives exactly Length slots. For example, 3 items use
                    ' indices 0 to 2.
                    ReDim itemIds(fdFlagSet.Items.Length - 1)
                    For i = 0 To (fdFlagSet.Items.Length - 1)
                        ' Unlike AddFlaggingDefinition, items without a name are not skipped here.
                        fdFlagSet.Items(i) = objData.AddEditFlaggingItem(fdFlagSet.Items(i))
                        itemIds(i) = fdFlagSet.Items(i).ID
                    Next
                End If
                ' Runs even when there are no items, passing the empty array from above.
                objData.DeleteFlaggingItems(itemIds, fdFlagSet.ID)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return fdFlagSet
    End Function
    Public Sub DeleteFlaggingDefinition(ByVal id As Int64)
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            objData.DeleteFlaggingDefinition(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Calls the same GetFlaggingDefinition as GetFlaggingDefinitionbyID, but with -1 in place of a
    ''' definition ID. objData is created outside the Try, so constructor failures are not routed to
    ''' ThrowException.
    ''' </summary>
    Public Function GetAllFlaggingDefinitions(ByVal WithItems As Boolean) As FlagDefData()
        Dim objData As New EkContentRW(Me.m_RequestInfo)
        Dim fdArray() As FlagDefData = CType(Array.CreateInstance(GetType(FlagDefData), 0), FlagDefData())
        Try
            fdArray = objData.GetFlaggingDefinition(-1, WithItems)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return fdArray
    End Function
    Public Function GetCommunityFlaggingDefinition(ByVal WithItems As Boolean) As FlagDefData
        Dim oData As New EkContentRW(Me.m_RequestInfo)
        Try
            Return oData.GetCommunityFlaggingDefinition(WithItems)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the first element of the lookup result. If the result is Nothing or empty, it
    ''' returns the new FlagDefData created below, so callers get an empty object instead of
    ''' Nothing.
    ''' </summary>
    Public Function GetFlaggingDefinitionbyID(ByVal DefinitionID As Int64, ByVal WithItems As Boolean) As FlagDefData
        Dim objData As New EkContentRW(Me.m_RequestInfo)
        Dim fdRet As FlagDefData = New FlagDefData
        Dim fdArr() As FlagDefData = CType(Array.CreateInstance(GetType(FlagDefData), 0), FlagDefData())
        Try
            fdArr = objData.GetFlaggingDefinition(DefinitionID, WithItems)
            If Not (fdArr Is Nothing) AndAlso (fdArr.Length > 0) Then
                fdRet = fdArr(0)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return fdRet
    End Function

#End Region

#Region "Distribution"

    ''' <summary>
    ''' None of the distribution methods catch exceptions, so errors from EkContentRW reach the
    ''' caller directly.
    ''' </summary>
    Public Sub AddDistributionRelationship(ByVal sourceContentId As Long, ByVal destinationContentId As Long, ByVal languageId As Int32) Implements IDistribution.AddDistributionRelationship
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        contentRw.AddDistributionRelationship(sourceContentId, destinationContentId, languageId)
    End Sub

    ''' <summary>
    ''' This overload identifies the source by a list Guid plus an item ID instead of a content ID.
    ''' </summary>
    Public Sub AddDistributionRelationship(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long, ByVal destinationContentId As Long, ByVal languageId As Int32) Implements IDistribution.AddDistributionRelationship
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        contentRw.AddDistributionRelationship(sharepointListId, sharepointItemId, destinationContentId, languageId)
    End Sub

    Public Sub DeleteDistributionRelationship(ByVal sourceContentId As Long, ByVal languageId As Int32) Implements IDistribution.DeleteDistributionRelationship
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        contentRw.DeleteDistributionRelationship(sourceContentId, languageId)
    End Sub

    ''' <summary>
    ''' Removes a relationship keyed by list Guid and item ID, for the given language.
    ''' </summary>
    Public Sub DeleteDistributionRelationship(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long, ByVal languageId As Int32) Implements IDistribution.DeleteDistributionRelationship
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        contentRw.DeleteDistributionRelationship(sharepointListId, sharepointItemId, languageId)
    End Sub

    Public Function GetDestinationContentId(ByVal sourceContentId As Long) As Long Implements IDistribution.GetDestinationContentId
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        Return contentRw.GetDestinationContentId(sourceContentId)
    End Function

    ''' <summary>
    ''' Looks up the destination using the Guid/item-ID form of the source.
    ''' </summary>
    Public Function GetDestinationContentId(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long) As Long Implements IDistribution.GetDestinationContentId
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        Return contentRw.GetDestinationContentId(sharepointListId, sharepointItemId)
    End Function

    Public Function GetSourceContentId(ByVal destinationContentId As Long) As Long Implements IDistribution.GetSourceContentId
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        Return contentRw.GetSourceContentId(destinationContentId)
    End Function

    ''' <summary>
    ''' Returns the source list Guid recorded for a destination content item.
    ''' </summary>
    Public Function GetSourceSharepointId(ByVal destinationContentId As Long) As Guid Implements IDistribution.GetSourceSharepointId
        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        Return contentRw.GetSourceSharepointId(destinationContentId)
    End Function

    Public Function GetFolderIdForContentId(ByVal contentId As Long) As Long Implements IDistribution.GetFolderIdForContentId

        Dim contentRw As New EkContentRW(Me.m_RequestInfo)
        Return contentRw.GetFolderIdForContentId(contentId)
    End Function

#End Region
#Region "Content Alias"

    ''' <summary>
    ''' Created through ObjectFactory on first access, then cached in m_aliasManager for the rest of
    ''' this EkContent instance's life.
    ''' </summary>
    Private ReadOnly Property UrlAliasManager As IAliasManager
        Get
            If IsNothing(Me.m_aliasManager) Then
                Me.m_aliasManager = ObjectFactory.GetAliasManager(Me.m_RequestInfo)
            End If

            Return Me.m_aliasManager
        End Get
    End Property
    ''' <summary>
    ''' Cached in the same way in m_aliasSettingsManager.
    ''' </summary>
    Private ReadOnly Property UrlAliasSettingsManager As IAliasSettingsManager
        Get
            If IsNothing(Me.m_aliasSettingsManager) Then
                Me.m_aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(Me.m_RequestInfo)
            End If

            Return Me.m_aliasSettingsManager
        End Get
    End Property
    ''' <summary>
    ''' The first access also creates the settings manager. The settings are loaded once and kept,
    ''' so later changes are not seen by this instance.
    ''' </summary>
    Private ReadOnly Property UrlAliasSettings As AliasSettings
        Get
            If IsNothing(Me.m_aliasSettings) Then
                Me.m_aliasSettings = Me.UrlAliasSettingsManager.Get()
            End If

            Return Me.m_aliasSettings
        End Get
    End Property

#End Region

#Region "Taxonomy Synhronization"

    Public Sub UpdateTaxonomySynchronization(ByVal taxonomyId As Long, ByVal synchronize As Boolean) Implements IContent.UpdateTaxonomySynchronization
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            objData.UpdateTaxonomySynchronization(taxonomyId, synchronize)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike its neighbours, this method swallows any exception and reports False, so a failed
    ''' lookup looks the same as an unsynchronized taxonomy.
    ''' </summary>
    Public Function IsSynchronizedTaxonomy(ByVal taxonomyId As Long, ByVal languageId As Integer) As Boolean Implements IContent.IsSynchronizedTaxonomy
        Try
            Dim objData As New EkContentRW(Me.m_RequestInfo)
            Return objData.IsSynchronizedTaxonomy(taxonomyId, languageId)
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "IContent"

    ''' <summary>
    ''' Filters on an exact folder ID and an exact title, without recursion into subfolders or read
    ''' filtering. Returns the first match, or Nothing when there are none. Which item comes first
    ''' among several is decided by GetContentList.
    ''' </summary>
    Public Function GetContentByTitle(ByVal title As String, ByVal folderId As Long) As ContentData Implements IContent.GetContentByTitle
        Dim contentItem As ContentData = Nothing
        Dim criteria As New Criteria(Of ContentProperty)
        criteria.AddFilter(ContentProperty.FolderId, CriteriaFilterOperator.EqualTo, folderId)
        criteria.AddFilter(ContentProperty.Title, CriteriaFilterOperator.EqualTo, title)

        Dim contentList As List(Of ContentData) = Me.GetContentList(criteria)

        If (contentList.Count > 0) Then
            contentItem = contentList(0)
        End If

        Return contentItem
    End Function

    ''' <summary>
    ''' Both shorter overloads pass False for every flag they do not take.
    ''' </summary>
    Public Function GetContentList(ByVal criteria As Criteria(Of ContentProperty)) As List(Of ContentData) Implements IContent.GetContentList

        Return Me.GetContentList(criteria, False, False)
    End Function

    Public Function GetContentList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean) As List(Of ContentData) Implements IContent.GetContentList
        Return Me.GetContentList(criteria, folderRecursive, False)
    End Function

    Public Function GetContentList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean, ByVal filterNonReadableContent As Boolean) As List(Of ContentData) Implements IContent.GetContentList
        Dim entityRw As EkContentRW = New EkContentRW(Me.RequestInformation)

        Return entityRw.GetContentList(criteria, folderRecursive, filterNonReadableContent)
    End Function

    ''' <summary>
    ''' Converts an HTML string to an XHTML string
    ''' </summary>
    ''' <param name="rawHtml">The Html to be converted</param>        
    ''' <returns fldName="ConvertHtmlContenttoXHTML">a string of XHTML</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function ConvertHtmlContenttoXHTML(ByVal rawHtml As String) As String Implements IContent.ConvertHtmlContenttoXHTML
        Dim xhtml As String = ""
        Try
            ' Raises the request script timeout to 1200 seconds, but only when an HTTP context is
            ' available, since conversion of large markup can be slow.
            If EkFunctions.IsContextValid() Then
                HttpContext.Current.Server.ScriptTimeout = 1200
            End If
            If (rawHtml.Length >= 0) Then
                Dim alErrors As TidyMessageCollection
                Dim sErrors As StringBuilder
                alErrors = New TidyMessageCollection
                Try
                    sErrors = New StringBuilder
                    ' HTML2XHTML is given xhtml and alErrors to fill. This method returns whatever
                    ' xhtml holds afterward.
                    HTML2XHTML(rawHtml, xhtml, alErrors) 'text should now contain the Tidy'ed up version of your HTML
                Catch ex As Exception
                    ' Wraps any conversion failure in a message for the user and keeps the
                    ' original as the inner exception.
                    Throw New Exception("There was an error saving HTML content, please ensure your HTML is valid" & Environment.NewLine & "Error Detail :" & ex.Message, ex)
                End Try
                ' Messages are inspected only when the collection reports at least one error. Once
                ' that happens, every message is walked, warnings included, except the two exact
                ' texts skipped below.
                If Not alErrors Is Nothing AndAlso alErrors.Errors > 0 Then
                    Dim error2Found As Object
                    Dim tidyErrors As IEnumerator
                    tidyErrors = alErrors.GetEnumerator()
                    While tidyErrors.MoveNext()
                        error2Found = tidyErrors.Current
                        If error2Found.ToString().Trim() = "line 1 column 1 - Warning: Inserting missing 'title' element" Then Continue While
                        If error2Found.ToString().Trim() = "line 1 column 29 - Info: Document content looks like HTML 2.0" Then Continue While
                        ' Each kept message is preceded by a line break. For example, with one
                        ' error plus the missing-title warning, the thrown text is a newline
                        ' followed by the error alone.
                        sErrors.AppendLine()
                        sErrors.Append(tidyErrors.Current)
                    End While
                    ' The builder is non-empty only if at least one message survived the two
                    ' skips.
                    If Not String.IsNullOrEmpty(sErrors.ToString()) Then
                        Throw New Exception(sErrors.ToString())
                    End If
                End If
            End If
        Catch ex As Exception
            ' Both the wrapped conversion failure and the joined Tidy messages end up here.
            EkException.ThrowException(ex)
        End Try
        ' If ThrowException returns after a failure, this returns whatever xhtml holds, which is
        ' empty unless HTML2XHTML filled it before the error.
        Return (xhtml)

    End Function
    ''' <summary>
    ''' ModifyAttributeValue modifies the given attribute in the given tag in the given original text.
    '''  Only relative links are changed just by inserting insertionString.
    ''' </summary>
    ''' <param name=fldName"originalText">text to be modified</param>
    ''' <param name=fldName"tagName">name of the tag to be modified within the text</param>
    ''' <param name=fldName"attribute">name of the tag's attribute</param>
    ''' <param name=fldName"insertionString">keyword to insert to make links relative</param>
    ''' <returns fldName="string">Modified text</returns>
    ''' <remarks>
    ''' </remarks>
    Function ModifyAttributeValue(ByVal originalText As String, ByVal tagName As String, ByVal attribute As String, ByVal insertionString As String) As String
        ' Matches from "<" plus tagName up to the first ">", lazily, and the match may span line
        ' feeds. tagName is placed into the pattern as given.
        Dim aTagMatcher As Regex = New Regex(String.Format("<{0}(.|" & vbLf & ")+?>", tagName))
        Dim aTagsCollected As MatchCollection = aTagMatcher.Matches(originalText)
        Dim aMatch As Match
        For Each aMatch In aTagsCollected
            Dim theTag As String = aMatch.ToString()
            ' Case-sensitive search for the first "attribute=" in the tag text.
            Dim attributeIndex As Integer = theTag.IndexOf(String.Format("{0}=", attribute))
            If (attributeIndex >= 0) Then
                ' Finds the first double quote after the attribute name. A single-quoted value has
                ' no double quote here, so it is not rewritten.
                Dim indexOfQuoteBefore As Integer = theTag.IndexOf("""", attributeIndex)
                ' allow href="#___" or href='#'
                If ((attribute.ToLower() = "href") OrElse (attribute.ToLower() = "src")) AndAlso (theTag.ToLower().IndexOf("http://") < 0) AndAlso (theTag.ToLower().IndexOf("https://") < 0) AndAlso (theTag.ToLower().IndexOf("javascript:") < 0) AndAlso (theTag.ToLower().IndexOf("mailto:") < 0) AndAlso (theTag.ToLower().IndexOf("ftp://") < 0) AndAlso (theTag.ToLower().IndexOf("#") < 0) Then
                    ' Reaching here means the attribute is href or src and the whole tag text, not
                    ' just this attribute, contains none of the listed schemes and no "#".
                    If (indexOfQuoteBefore >= 0) Then
                        ' Inserts insertionString just inside the opening quote. For example, with
                        ' "site/", href="img/a%20b.gif" becomes href="site/img/a%20b.gif".
                        theTag = theTag.Insert(indexOfQuoteBefore + 1, insertionString)
                        Dim indexOfQuoteAfter As Integer = theTag.IndexOf("""", indexOfQuoteBefore + 1)
                        ' The slice runs from the opening quote up to, but not including, the
                        ' closing quote. In the example it is "site/img/a%20b.gif with its leading
                        ' quote.
                        Dim uriToReplace As String = theTag.Substring(indexOfQuoteBefore, indexOfQuoteAfter - indexOfQuoteBefore)
                        ' URL-decodes the slice, then turns spaces into underscores. In the
                        ' example, "site/img/a%20b.gif becomes "site/img/a_b.gif.
                        Dim fixedUri As String = HttpUtility.UrlDecode(uriToReplace).Replace(" ", "_")
                        theTag = theTag.Replace(uriToReplace, fixedUri)
                    End If
                End If
                ' Replaces every copy of the original tag text in the whole document. Later
                ' matches with identical text then find nothing left to replace, so the insertion
                ' is not applied twice.
                originalText = originalText.Replace(aMatch.ToString(), theTag)
            End If
        Next aMatch
        Return (originalText)
    End Function

#End Region

End Class
