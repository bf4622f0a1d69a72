' Exposes the CMS's content and folder operations as a request-scoped API object. Most methods
' pack their arguments into keyed Collections or request objects and forward them to EkContentRef,
' and use EkTaskRef, EkUserRef, EkSiteRef and EkLibraryRef for workflow, login and library
' settings. Current hands out one instance per HTTP request through HttpContext.Items and
' refreshes its user identity on each access. Workflow methods build on each other:
' PublishContentById checks in before choosing between an approval task and submission, and
' CheckOutContentById reads the status through GetContentStatusById. Many methods pass failures to
' EkException.ThrowException, while the documented check-in and metadata methods log and rethrow.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.HttpContext
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.BusinessObjects.Users
Imports Jallavik.Cms.Content.EkContentRef
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.BusinessObjects.Content
Imports Jallavik.Cms.BusinessObjects.Communities
Imports Jallavik.Cms.BusinessObjects.Community
Imports Jallavik.Cms.Comments
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Library
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Common.EkEnumeration

Partial Public Class ContentAPI
    Inherits CommonApi
    ''' <summary>
    ''' Key under which the per-request instance is stored in HttpContext.Items, so all callers in
    ''' one request share it.
    ''' </summary>
    Private Shared CacheKeyContentAPI As String = "urn:Jallavik.Cms.ContentAPI"
    ''' <summary>
    ''' Shared lock object guarding creation of the per-request instance.
    ''' </summary>
    Private Shared SingletonSyncObject As New Object

    ''' <summary>
    ''' Returns the instance cached for the current HTTP request, creating and storing it on first
    ''' use. Outside a valid HTTP context, every call builds a fresh, uncached ContentAPI whose user
    ''' IDs are not refreshed.
    ''' </summary>
    Public Shared ReadOnly Property Current() As ContentAPI
        Get
            Dim oModule As ContentAPI = Nothing

            If EkFunctions.IsContextValid Then
                ' Items is per request, so a cached instance never leaks into another request.
                oModule = HttpContext.Current.Items(CacheKeyContentAPI)
                If oModule Is Nothing Then
                    ' The lock serialises construction and storage, but the Nothing check sits
                    ' outside it, so two threads in the same request could each build an instance
                    ' and the last one stored wins.
                    SyncLock (SingletonSyncObject)
                        oModule = New ContentAPI
                        HttpContext.Current.Items(CacheKeyContentAPI) = oModule
                    End SyncLock
                End If
                ' UserId and CallerId are copied from LoggedInUserId on every access, not just at
                ' creation, so request-level identity follows the current login state even after a
                ' method has changed it.
                oModule.RequestInformationRef.UserId = oModule.LoggedInUserId
                oModule.RequestInformationRef.CallerId = oModule.LoggedInUserId
            End If
            ' Fallback for code that runs without an HTTP context, such as background work.
            If (oModule Is Nothing) Then oModule = New ContentAPI()
            Return oModule
        End Get
    End Property

    Public Function GetContentById(ByVal Id As Int64, Optional ByVal Type As ContentResultType = ContentResultType.Published) As ContentData
        Return EkContentRef.GetContentById(Id, Type)
    End Function

    Public Function GetBlogPostbyId(ByVal Id As Int64) As BlogPostData
        Return EkContentRef.GetBlogPostbyId(Id)
    End Function

    ''' <summary>
    ''' Adds content as the current user: the four leading empty strings stand in for user name,
    ''' password, domain and the fourth credential slot, so no login is attempted.
    ''' </summary>
    Public Function AddContent(ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHtml As String, ByVal ContentLanguage As String, ByVal FolderId As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXml As Object) As Long
        Return EkContentRef().AddContent("", "", "", "", ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml)
    End Function
    ''' <summary>
    ''' Adds content under the given credentials when no user is logged in on this instance, then
    ''' restores the anonymous state so the temporary login does not linger on the shared
    ''' per-request object.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHtml As String, ByVal ContentLanguage As String, ByVal FolderId As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXml As Object) As Long
        'login/or out
        Dim login_state As New Collections.Hashtable
        Dim ref As User.EkUser
        Dim DidLogin As Boolean = False
        Dim rv As Long
        ref = EkUserRef
        ' Login is attempted only when UserId is 0; an already-identified instance adds content as
        ' itself and the credentials are simply passed through.
        If (Me.UserId = 0) Then
            If EkFunctions.IsContextValid() Then
                ' Authenticates against the request's SERVER_NAME and auto-adds unknown users as
                ' Authors. Without an HTTP context, login_state stays empty and no identity is
                ' set.
                login_state = ref.logInUser(UserName, Password, HttpContext.Current.Request.ServerVariables("SERVER_NAME"), Domain, Me.AuthProtocol, False, EkEnumeration.AutoAddUserTypes.Author)
            End If
            ' An empty result means the login failed or was skipped, so UserId stays 0 and the
            ' content call below runs unauthenticated.
            If (login_state.Count > 0) Then
                Me.UserId = Convert.ToInt64(login_state("UserID"))
                ' CookieSite combines the site path with the login number returned, e.g. a
                ' SitePath of "/cms/" and LoginNumber 17 give "/cms/,17".
                Me.CookieSite = Me.SitePath & "," & login_state("LoginNumber")
            End If
            ' Set whenever UserId was 0, even if the login produced nothing, so the reset below
            ' runs in both cases.
            DidLogin = True
        End If
        'Now do work
        rv = EkContentRef().AddContent(UserName, Password, Domain, "", ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml)
        'logout
        If (DidLogin) Then
            ' Clears the temporary identity on this object and on RequestInformationRef so later
            ' calls in the same request are not made as the logged-in user.
            Me.UserId = 0
            Me.CookieSite = ""
            Me.RequestInformationRef.UserId = 0
        End If
        Return rv
    End Function

    '*********** ADD CONTENT BY XML configuration *********************
    Public Function AddContent(ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal folderID As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, ByVal ContentID As Int64) As Long
        Return EkContentRef.AddContent("", "", "", "", ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, ContentID)
    End Function
    ''' <summary>
    ''' Overload that passes an XML configuration ID and a template ID through to
    ''' EkContentRef.AddContent.
    ''' </summary>
    Public Function AddContent(ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal folderID As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, ByVal XmlID As Int64, ByVal TemplateID As Int64) As Long
        Return EkContentRef.AddContent("", "", "", "", ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, XmlID, TemplateID)
    End Function
    Public Function AddContent(ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal folderID As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, ByVal XmlID As Int64, ByVal TemplateID As Int64, ByVal CleanHtml As Boolean) As Long
        ' Spells out every remaining argument of the full AddContent signature: content ID 0,
        ' ordinary Content type and subtype, an empty string, TryCheckIn as the add action, and
        ' the caller's CleanHtml flag.
        Return EkContentRef.AddContent("", "", "", "", ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHTML, ContentLanguage, folderID, GoLive, EndDate, MetaInfoXML, 0, XmlID, TemplateID, CMSContentType.Content, CMSContentSubtype.Content, "", ContentAddAction.TryCheckIn, CleanHtml)
    End Function
    ''' <summary>
    ''' Stores each file posted with the current request as an asset, then adds the content itself.
    ''' Files are paired with assetdata by position, so assetdata(0) describes Request.Files(0), and
    ''' so on.
    ''' </summary>
    Public Function AddContentWithMedia(ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHtml As String, ByVal ContentLanguage As String, ByVal FolderId As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal assetdata() As Jallavik.Cms.AssetUpdateData, ByVal MetaInfoXml As Object) As Long
        Dim postedContent As HttpFileCollection = Nothing

        ' add all media files
        If EkFunctions.IsContextValid Then
            postedContent = HttpContext.Current.Request.Files
        End If
        If postedContent IsNot Nothing Then
            For count As Integer = 0 To postedContent.Count - 1
                Dim file As HttpPostedFile = postedContent(count)
                ' The Boolean result of AddAsset is not examined, so a failed asset does not stop
                ' the content from being added.
                Dim ok As Boolean = EkContentRef().AddAsset(file.InputStream, assetdata(count), True)
            Next
        End If

        ' add the content
        Return EkContentRef().AddContent("", "", "", "", ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml)
    End Function

    ''' <summary>
    ''' Convenience overload that writes one metadata value and lets the action be logged (skip flag
    ''' False).
    ''' </summary>
    Public Function UpdateContentMetaData(ByVal ContentID As Int64, ByVal MetaID As Int64, ByVal MetaText As String) As Boolean
        Return UpdateContentMetaData(ContentID, MetaID, MetaText, False)
    End Function

    ''' <summary>
    ''' Wraps one metadata value in the array-in-Collection shape that EkContentRef.UpdateMetaData
    ''' consumes. Slot 0 of the four-element array is left empty; slots 1 to 3 carry the metadata
    ''' type ID, the content ID and the text.
    ''' </summary>
    Public Function UpdateContentMetaData(ByVal ContentID As Int64, ByVal MetaID As Int64, ByVal MetaText As String, ByVal bSkipPerformActionLog As Boolean) As Boolean
        Dim arr(3) As Object
        arr(1) = MetaID
        arr(2) = ContentID
        arr(3) = MetaText
        Dim coll As Object = New Collection
        ' coll is late-bound Object, so the array is added under the key 0; only this single entry
        ' is sent.
        coll.Add(arr, 0)
        Return EkContentRef().UpdateMetaData(coll, bSkipPerformActionLog)
    End Function

    ''' <summary>
    ''' Builds an RSS feed for a list of content IDs, using the current request's URL, host and
    ''' query string as feed context. Without an HTTP context, all three are passed as empty
    ''' strings.
    ''' </summary>
    Public Function GetRssForContentList(ByVal ContentIds As String) As String
        Dim output As String = ""
        Dim queryString As String = ""
        Dim TemplateName As String = ""
        Dim server_name As String = ""
        Dim req As New ContentRequest

        Try
            If EkFunctions.IsContextValid Then
                TemplateName = HttpContext.Current.Request.ServerVariables("URL")
                server_name = HttpContext.Current.Request.ServerVariables("SERVER_NAME")
                ' The query string is copied only when non-empty, so queryString stays "" rather
                ' than taking whatever value the server variable has.
                If HttpContext.Current.Request.ServerVariables("QUERY_STRING") <> "" Then
                    queryString = HttpContext.Current.Request.ServerVariables("QUERY_STRING")
                End If
            End If
            req.Ids = ContentIds
            ' -1 disables type filtering so every listed item is included whatever its content
            ' type.
            req.ContentType = -1 'regardless of type, get the content
            output = EkContentRef.GetRssForContentList(req, TemplateName, server_name, queryString)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (output)
    End Function

    ''' <summary>
    ''' Same as GetRssForContentList, but for content objects already loaded by the caller rather
    ''' than IDs to fetch.
    ''' </summary>
    Public Function GenerateRssForContents(ByVal Content() As Common.ContentBase) As String
        Dim output As String = ""
        Dim queryString As String = ""
        Dim TemplateName As String = ""
        Dim server_name As String = ""
        Try
            If EkFunctions.IsContextValid Then
                TemplateName = HttpContext.Current.Request.ServerVariables("URL")
                server_name = HttpContext.Current.Request.ServerVariables("SERVER_NAME")
                If HttpContext.Current.Request.ServerVariables("QUERY_STRING") <> "" Then
                    queryString = HttpContext.Current.Request.ServerVariables("QUERY_STRING")
                End If
            End If
            output = EkContentRef.GenerateRssForContents(Content, TemplateName, server_name, queryString)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (output)
    End Function

    ''' <summary>
    ''' Loads the content named in req and wraps it in a ContentResult. Errors are not thrown: they
    ''' come back as an empty item array with ErrorMessage set, so callers must check ErrorMessage
    ''' instead of catching.
    ''' </summary>
    Public Function LoadContentByIds(ByRef req As ContentRequest, Optional ByVal page As System.Web.UI.Page = Nothing) As ContentResult
        Dim results As ContentResult
        Dim server_Name As String = ""
        Try
            results = New ContentResult
            If page IsNot Nothing Then
                ' The host is taken from the page only when one is given; otherwise an empty
                ' server name is passed to the loader.
                server_Name = page.Request.Url.Host.ToString()
            End If
            results.Item = EkContentRef.LoadContentListByIds(req, server_Name)
            ' A Nothing array from the loader is reported as Count 0 while Item stays Nothing; the
            ' catch branch instead supplies an empty array.
            If results.Item Is Nothing Then
                results.Count = 0
            Else
                results.Count = results.Item.Length
            End If
        Catch ex As Exception
            results = New ContentResult
            results.Item = New ContentBase() {}
            results.ErrorMessage = ex.Message
        End Try
        Return (results)

    End Function

    ''' <summary>
    ''' Builds a quick link for displaying content by packing the identifiers and the staging and
    ''' production domains into a Collection keyed by name, which GetQuicklink reads together with
    ''' the given host.
    ''' </summary>
    Function GetContentDisplayLink(ByVal ContentType As Integer, ByVal ContentId As String, ByVal ContentLanguage As String, ByVal FolderId As String, ByVal host As String, ByVal StagingDomain As String, ByVal ProductionDomain As String) As String
        Dim sReturnValue As String = ""
        Try
            Dim ht As New Collection
            ht.Add(ContentId, "ContentID")
            ht.Add(ContentLanguage, "ContentLanguage")
            ht.Add(FolderId, "FolderID")
            ht.Add(StagingDomain, "StagingDomain")
            ht.Add(ProductionDomain, "ProductionDomain")
            ht.Add(ContentType, "ContentType")
            sReturnValue = EkContentRef().GetQuicklink(ht, host)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sReturnValue
    End Function

    ''' <summary>
    ''' Checks the content in, then either opens an approval task for the folder's preapproval group
    ''' or submits the content for publication. The result is that of the last workflow call made.
    ''' </summary>
    Public Function PublishContentById(ByVal ContentId As Int64, ByVal FolderId As Int64, ByVal ContentLanguage As Integer, ByVal dontCreateTask As String, ByVal UserID As Int64, ByVal TaskTitle As String) As Boolean
        Dim ref As Jallavik.Cms.Content.EkTask
        Dim tRet As Boolean = False
        Try
            ref = EkTaskRef
            ' Check-in comes first so the content is no longer locked by the editor before it
            ' enters workflow.
            EkContentRef().CheckIn(ContentId, "")

            Dim sSiteVars As Hashtable = EkSiteRef().GetSiteVariables()
            Dim formVars As New Collection
            Dim FolderPreapprovalData As Collection = EkContentRef.GetFolderPreapprovalGroup(FolderId)
            ' A folder with no preapproval group yields 0 here, which sends the content straight
            ' to SubmitForPublicationv2_0 below.
            Dim PreapprovalGroup As Long = CLng(FolderPreapprovalData("UserGroupID"))
            If (PreapprovalGroup > 0) Then
                ' Any non-empty dontCreateTask value suppresses task creation and falls through to
                ' normal submission.
                If (dontCreateTask = "") Then
                    Dim sTaskTitle As String
                    ' Language 1 gets no suffix; others are appended, e.g. TaskTitle "Review_",
                    ' ContentId 42, language 1036 gives "Review_42_Task1036", while language 1
                    ' gives "Review_42_Task".
                    If ContentLanguage = 1 Then
                        sTaskTitle = TaskTitle & ContentId & "_Task"
                    Else
                        sTaskTitle = TaskTitle & ContentId & "_Task" & ContentLanguage
                    End If

                    ' Language is set on the task object before IsTaskAlreadyCreated so the
                    ' existence check sees the right language.
                    ref.ContentLanguage = ContentLanguage
                    ref.LanguageID = ContentLanguage
                    If Not ref.IsTaskAlreadyCreated(ContentId) Then
                        ref.TaskTitle = sTaskTitle
                        ref.AssignToUserGroupID = PreapprovalGroup
                        ref.AssignedByUserID = UserID
                        ref.State = Common.EkEnumeration.AplState.Assigned
                        ref.ContentID = ContentId
                        ref.Priority = Common.EkEnumeration.TaskPriority.Easy
                        ref.CreatedByUserID = UserID
                        ref.ContentLanguage = ContentLanguage
                        ref.LanguageID = ContentLanguage
                        ' The new task is assigned to the preapproval group, created and assigned
                        ' by UserID, with Easy priority.
                        tRet = ref.AddTask()
                        ' Marks the content with state "T" after the task is added; this value
                        ' overwrites the AddTask result in tRet.
                        tRet = EkContentRef().SetContentState(ContentId, "T")
                    Else
                        ' A task for this content already exists, so the content is submitted for
                        ' publication instead of getting a second task.
                        tRet = EkContentRef().SubmitForPublicationv2_0(ContentId, FolderId, "")
                    End If
                Else
                    tRet = EkContentRef().SubmitForPublicationv2_0(ContentId, FolderId, "")
                End If
            Else
                tRet = EkContentRef().SubmitForPublicationv2_0(ContentId, FolderId, "")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ref = Nothing
        Return tRet
    End Function

    ''' <summary>
    ''' Checks content out for editing. If the content is in state "S" and the current user may
    ''' approve it, ownership is taken first so the checkout is allowed.
    ''' </summary>
    Public Function CheckOutContentById(ByVal ContentId As Int64) As Boolean
        Try
            'Take ownership if checked-in by admin and the user is approver
            If (GetContentStatusById(ContentId) = "S") Then
                If LoadPermissions(ContentId, "content", PermissionResultType.All).CanApprove Then
                    EkContentRef().TakeOwnership(ContentId)
                End If
            End If
            ' The result of CheckContentOutv2_0 is returned; False is returned only if
            ' ThrowException returns instead of throwing.
            Return EkContentRef().CheckContentOutv2_0(ContentId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the lock on the item.
    ''' </summary>
    ''' <param name="contentId">content ID of content to check in</param>
    ''' <returns>True if successful, or false otherwise</returns>
    Public Function CheckInContentById(ByVal contentId As Int64) As Boolean
        Return CheckInContentById(contentId, "")
    End Function

    ''' <summary>
    ''' Removes the lock on the item.
    ''' </summary>
    ''' <param name="contentId">content ID of content to check in</param>
    ''' <param name="assetFileName">assetFileName to check in</param>
    ''' <returns>True if successful, or false otherwise</returns>
    Public Function CheckInContentById(ByVal contentId As Int64, ByVal assetFileName As String) As Boolean
        Dim retVal As Boolean
        Try
            ' An empty asset file name (as used by the one-argument overload) checks in the
            ' content alone.
            retVal = EkContentRef().CheckIn(contentId, assetFileName)
        Catch ex As Exception
            retVal = False
            EkException.LogException(ex)
            ' Throw rethrows the original exception after logging, keeping its stack trace, so the
            ' False assigned above never reaches the caller.
            Throw
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Updates the metadata associated with a content.
    ''' </summary>
    ''' <param name="contentIdList">
    ''' A list of content IDs (unique identifiers). For each ID in the list, all
    ''' associated <paramref name="metaDataList"/> will be updated.
    ''' </param>
    ''' <param name="metadataList">
    ''' A list of metadata.
    ''' </param>
    ''' <returns>True if successful, or false otherwise.</returns>
    Public Function UpdateContentMetaData(contentIdList As IEnumerable(Of Int64), metadataList As IEnumerable(Of ContentMetaData)) As Boolean
        Dim retVal As Boolean
        Dim contentId As Int64 = 0

        Try
            ' Every ID greater than 0 is updated with the whole metadata list; zero and negative
            ' IDs are skipped silently.
            For Each contentId In contentIdList
                If (contentId > 0) Then
                    ' Or (not OrElse) always runs the call, so every content ID is processed even
                    ' after one succeeds; the result is True if any content's update returned
                    ' True. An empty list, or one with only non-positive IDs, returns False.
                    retVal = retVal Or UpdateContentMetaData(contentId, metadataList)
                End If
            Next
        Catch ex As Exception
            retVal = False
            EkException.LogException(ex)
            Throw
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Updates the metadata associated with a content.
    ''' </summary>
    ''' <param name="contentId">Content to update (unique identifier).</param>
    ''' <param name="metadataList">
    ''' A list of metadata.
    ''' </param>
    ''' <returns>True if successful, or false otherwise.</returns>
    Public Function UpdateContentMetaData(contentId As Int64, metadataList As IEnumerable(Of ContentMetaData)) As Boolean
        Dim retVal As Boolean
        Dim metaData As ContentMetaData = Nothing

        Try
            For Each metaData In metadataList
                ' Entries with a TypeId of 0 or less are skipped.
                If metaData.TypeId > 0 Then
                    ' Each entry goes through the three-argument overload, which writes one value
                    ' per call with action logging enabled; the result is True if any single write
                    ' succeeded.
                    retVal = retVal Or UpdateContentMetaData(contentId, metaData.TypeId, metaData.Text)
                End If
            Next
        Catch ex As Exception
            retVal = False
            EkException.LogException(ex)
            Throw
        End Try

        Return retVal
    End Function

    Public Function UndoCheckoutById(ByVal ContentId As Int64) As Boolean
        Try
            ' Releases the checkout without saving; the result of UndoCheckOutv2_0 is passed
            ' through.
            Return EkContentRef().UndoCheckOutv2_0(ContentId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the content's workflow status string from the ContentStatus entry of
    ''' GetContentStatev2_0, e.g. "S", which CheckOutContentById tests. It stays "" if
    ''' ThrowException returns after an error.
    ''' </summary>
    Public Function GetContentStatusById(ByVal ContentId As Int64) As String
        Dim sStatus As String = ""
        Try
            sStatus = EkContentRef().GetContentStatev2_0(ContentId).Item("ContentStatus")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sStatus
    End Function


    Public Function GetFieldsByFolder(ByVal FolderID As Int64, ByVal LanguageID As Integer) As Collection

        Try
            ' Returns the field Collection defined for the folder in the given language, or
            ' Nothing if ThrowException returns after an error.
            Return EkContentRef().GetFieldsByFolder(FolderID, LanguageID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the content by passing its ID under the ContentID key, the keyed-Collection form
    ''' DeleteContentv2_0 reads.
    ''' </summary>
    Public Function DeleteContentItemById(ByVal Id As Int64) As Boolean
        Dim ht As New Collection
        Try
            ht.Add(Id, "ContentID")
            Return EkContentRef().DeleteContentv2_0(ht)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Labels the specified content as "deleted" and moves it to the Recycle Bin. 
    ''' </summary>
    ''' <param name="cId">Content ID</param>
    ''' <param name="fId">Folder ID</param>
    ''' <returns>True if successful, or false otherwise.</returns>
    Public Function SubmitForDelete(ByVal cId As Int64, ByVal fId As Int64) As Boolean
        Dim bRet As Boolean = False
        Try
            ' Per the summary, the content goes to the Recycle Bin rather than being removed
            ' outright; the folder ID is passed along with the content ID.
            bRet = EkContentRef.SubmitForDeletev2_0(cId, fId)
        Catch ex As Exception
            bRet = False
            EkException.ThrowException(ex)
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Deletes a folder by passing its ID under the FolderID key to DeleteContentFolderv2_0.
    ''' </summary>
    Public Function DeleteFolderById(ByVal Id As Int64) As Boolean
        Dim ht As New Collection
        Try
            ht.Add(Id, "FolderID")
            Return EkContentRef().DeleteContentFolderv2_0(ht)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Renames a folder by loading its current properties and sending them all back with only
    ''' FolderName replaced, so the update call receives every other setting unchanged.
    ''' </summary>
    Public Function RenameFolderById(ByVal cId As Long, ByVal title As String) As Boolean
        Dim ht As New Collection
        Dim folder As New FolderData
        Try
            Dim ref As Jallavik.Cms.Content.EkContent = EkContentRef
            folder = Me.GetFolderById(cId)
            ht.Add(folder.Description, "FolderDescription")
            ht.Add(folder.Id, "FolderID")
            ht.Add(folder.StyleSheet, "StyleSheet")
            ht.Add(folder.XmlConfiguration, "XmlConfiguration")
            ht.Add(folder.TemplateFileName, "TemplateFileName")
            ht.Add(folder.XmlInherited, "XmlInherited")
            ht.Add(folder.PublishPdfActive, "PublishPdfActive")
            ht.Add(folder.SitemapInherited, "SitemapPathInherit")
            ht.Add(folder.SitemapInheritedFrom, "SitemapInheritedFrom")
            ht.Add(folder.SitemapPath, "SitemapPath")
            ' The only value taken from the caller; everything else comes from the folder as
            ' loaded.
            ht.Add(title, "FolderName")
            ht.Add(folder.PublishHtmlActive, "PublishHtmlActive")

            ht.Add(folder.MetaInherited, "InheritMetadata")
            ht.Add(folder.MetaInheritedFrom, "InheritMetadataFrom")

            Return ref.UpdateFolderPropertiesv2_0(ht)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    '''<summary>
    ''' Checks whether the logged-in user can approve the specified content.
    ''' </summary>
    ''' <param name="cId">Content ID</param>
    ''' <returns>True if the user is able to approve the content, or false otherwise.</returns>
    Public Function CanApproveContent(ByVal cId As Int64) As Boolean
        Dim bRet As Boolean = False
        Dim params As New Collection
        Try
            Dim ref As Jallavik.Cms.Content.EkContent = EkContentRef
            ' CanIv2_0 returns a permission Collection for the item; only its CanIApprove entry is
            ' read and converted to Boolean.
            bRet = EkContentRef.CanIv2_0(cId, "content").Item("CanIApprove")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return bRet
    End Function

    '' <summary>
    ''' Approves the specified content, chaning its state to "published."
    ''' </summary>
    ''' <param name="cId">Content ID</param>
    ''' <returns>True if approval was successfull, or false otherwise.</returns>
    Public Function ApproveContent(ByVal cId As Int64) As Boolean
        Dim bRet As Boolean = False
        Try
            Dim ref As Jallavik.Cms.Content.EkContent = EkContentRef
            ' Approves with an empty comment string.
            bRet = EkContentRef.Approvev2_0(cId, "")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return bRet
    End Function

    '' <summary>
    ''' Declines an approval for the specified content. 
    ''' </summary>
    ''' <param name="cId">Content ID</param>
    ''' <returns>True if the declination was successful, or false otherwise.</returns>
    Public Function DeclineContent(ByVal cId As Int64) As Boolean
        Dim bRet As Boolean = False
        Try
            Dim ref As Jallavik.Cms.Content.EkContent = EkContentRef
            ' Declines the pending approval with an empty comment string.
            bRet = EkContentRef.DeclineApproval2_0(cId, "")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Looks up the content that owns an asset; -1 is returned if the lookup throws and
    ''' ThrowException returns.
    ''' </summary>
    Public Function GetContentIdFromAssetId(ByVal AssetId As String) As Long
        Dim id As Long = -1
        Try
            Dim ref As Jallavik.Cms.Content.EkContent = EkContentRef
            id = EkContentRef.GetContentIDFromAssetId(AssetId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return id
    End Function

#Region "  Create New Folder By Parent Folder ID "

    ''' <summary>
    ''' Creates a new Community folder under a specified parent folder.
    ''' </summary>
    ''' <param name="fId">Parent Folder ID</param>
    ''' <param name="title">Title for the new Community folder</param>
    ''' <returns>The ID of the new folder, or -1.</returns>
    Public Function CreateNewCommunityFolderByParentId(ByVal fId As Int64, ByVal title As String) As Long

        ' Delegates to the shared folder builder with the Community type so the new folder is
        ' flagged as a community folder.
        Return pCreateNewFolderByParentId(fId, title, FolderType.Community)

    End Function

    ''' <summary>
    ''' Creates a child folder under fId that starts with a copy of the parent's settings, adds
    ''' library directories and load-balance path counts, then returns the new folder's ID found by
    ''' path.
    ''' </summary>
    Private Function pCreateNewFolderByParentId(ByVal fId As Int64, ByVal title As String, ByVal FolderType As FolderType) As Long
        Dim params As New Collection
        Dim flags As New Collection
        Dim imageFlags As New Collection
        Dim temp As Boolean
        Dim FileCount As Integer
        Dim folder As New FolderData
        Try
            Dim ref As Jallavik.Cms.Content.EkContent = EkContentRef
            ' The parent's FolderData supplies every setting below, so the child starts as a copy
            ' of its parent apart from name and parent.
            folder = Me.GetFolderById(fId)

            params.Add(folder.Description, "FolderDescription")
            ' FolderID holds the parent's ID here, and ParentID below repeats it.
            params.Add(folder.Id, "FolderID")
            params.Add(folder.StyleSheet, "StyleSheet")
            params.Add(folder.XmlConfiguration, "XmlConfiguration")
            params.Add(folder.TemplateFileName, "TemplateFileName")
            params.Add(folder.XmlInherited, "XmlInherited")
            params.Add(folder.PublishPdfActive, "PublishPdfActive")
            params.Add(folder.SitemapInherited, "SitemapPathInherit")
            params.Add(folder.SitemapInheritedFrom, "SitemapInheritedFrom")
            params.Add(folder.SitemapPath, "SitemapPath")
            params.Add(title, "FolderName")
            params.Add(folder.PublishHtmlActive, "PublishHtmlActive")
            params.Add(fId, "ParentID")

            params.Add(folder.MetaInherited, "InheritMetadata")
            params.Add(folder.MetaInheritedFrom, "InheritMetadataFrom")
            params.Add(folder.AliasInherited, "InheritAlias")
            params.Add(folder.AliasInheritedFrom, "InheritAliasFrom")
            params.Add(folder.AliasRequired, "AliasRequired")
            params.Add(folder.IscontentSearchable, "IscontentSearchable")
            params.Add(folder.IsContentSearchableInherited, "IsContentSearchableInherited")
            params.Add(folder.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")
            params.Add(folder.DisplaySettings, "DisplaySettings")
            params.Add(folder.IsDisplaySettingsInherited, "IsDisplaySettingsInherited")
            params.Add(folder.DisplaySettingsInheritedFrom, "DisplaySettingsInheritedFrom")

            ' Compares the enum against the literal 6; only that value adds the IsCommunityFolder
            ' flag, so ContentFolder requests omit it.
            If FolderType = 6 Then '' Community ('community') type Folder
                params.Add("true", "IsCommunityFolder")
            End If


            'Add LoadBalance for Images
            imageFlags = EkLibraryRef.GetLibrarySettingsv2_0
            ' Absolute image and file directories from the library settings go into the parameters
            ' for the folder creation call.
            params.Add(imageFlags.Item("ImageDirectory"), "AbsImageDirectory")
            params.Add(imageFlags.Item("FileDirectory"), "AbsFileDirectory")
            flags = EkLibraryRef.GetAllLBPaths("images")
            If (flags.Count <> 0) Then
                ' loop thru collection of lb paths
                For Each flag As Object In flags
                    ' Counts the load-balanced image paths, e.g. three configured image paths give
                    ' LoadBalanceImageCount 3; an empty collection leaves 0.
                    FileCount += 1
                Next
            End If
            params.Add(FileCount, "LoadBalanceImageCount")
            ' The counter is reset so the file count does not include the image paths.
            FileCount = 0
            flags = EkLibraryRef.GetAllLBPaths("files")
            If (flags.Count <> 0) Then
                ' loop thru collection of lb paths
                For Each flag As Object In flags
                    FileCount += 1
                Next
            End If
            params.Add(FileCount, "LoadBalanceFileCount")

            temp = ref.AddContentFolderv2_0(params)
            ' A True result from AddContentFolderv2_0 makes the method return -1; only a False
            ' result leads to the lookup of the new folder.
            If (temp) Then
                Return -1
            Else
                ' The new folder is found by path: the parent's path, a backslash, then the title,
                ' so the ID depends on the title matching the created folder's name.
                Return ref.GetFolderID(ref.GetFolderPath(fId) & "\" & title)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates a new content folder under a specified parent folder.
    ''' </summary>
    ''' <param name="fId">Parent Folder ID</param>
    ''' <param name="title">Title for the new folder</param>
    ''' <returns>The ID of the new folder, or -1.</returns>
    Public Function CreateNewFolderByParentId(ByVal fId As Int64, ByVal title As String) As Long

        ' Delegates to the shared folder builder with the ordinary content folder type, so no
        ' community flag is added.
        Return pCreateNewFolderByParentId(fId, title, FolderType.ContentFolder)

    End Function

#End Region

End Class
