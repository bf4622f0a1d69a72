Imports System
Imports System.Collections.ObjectModel
Imports System.Web
Imports System.Linq
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Core.Packaging
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.Framework.ApplicationBlocks.Data
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Search
Imports System.Web.Caching
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.API


Namespace API.Community
    ''' <summary>
    ''' Thin wrapper over the tags service. Every member follows the same shape: it fetches the
    ''' service into TagsAPI, forwards the arguments unchanged, and restores the acting user in a
    ''' Finally block. The user is reset whether the call returns or throws. No member checks its
    ''' arguments, so ids, empty text and Nothing go straight to the service, and the service's
    ''' exceptions reach the caller.
    ''' </summary>
    Public Class Tags
        Inherits Jallavik.Cms.API.Common


#Region "Public Methods"

        ''' <summary>
        ''' Associates a tag to a content item
        ''' </summary>
        ''' <param name="tag">The <see cref="TagData"/> object being added to the content</param>
        ''' <returns><see cref="Long"/></returns>
        Public Function AddTag(ByRef tag As TagData) As Long
            ' The Try opens before the service is fetched. A failure while getting TagsAPIInstance
            ' therefore still reaches the Finally and restores the user.
            Try
                ' The field is reassigned on every call instead of being cached, so each call
                ' works with whatever TagsAPIInstance yields at that moment.
                TagsAPI = TagsAPIInstance
                ' tag is declared ByRef, so the caller's variable follows any replacement the
                ' service passes back through this parameter.
                Return TagsAPI.AddTag(tag)
            Finally
                ' Visual Basic evaluates the Return expression first and runs the Finally after
                ' it. The user is restored before the caller receives the id.
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a content item
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the content</param>
        ''' <param name="contentId">Id of the content to which the tag is being added</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToContent(tagText As String, contentId As Long) As TagData
            Try
                TagsAPI = TagsAPIInstance
                ' No user or language is passed in this overload, so whatever the service applies
                ' when they are omitted is used.
                Return TagsAPI.AddTagToContent(tagText, contentId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a content item
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the content</param>
        ''' <param name="contentId">Id of the content to which the tag is being added</param>
        ''' <param name="userId">ID of the user adding this tag</param>
        ''' <param name="languageId">ID of the language for which to base the tag text</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToContent(tagText As String, contentId As Long, userId As Long, languageId As Integer) As TagData
            Try
                TagsAPI = TagsAPIInstance
                ' Same as the two-argument overload, but the acting user and the language are
                ' given explicitly.
                Return TagsAPI.AddTagToContent(tagText, contentId, userId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a community group
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the community group</param>
        ''' <param name="groupId">Id of the community group to which the tag is being added</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToCommunityGroup(tagText As String, groupId As Long) As TagData
            Try
                TagsAPI = TagsAPIInstance
                ' Group counterpart of AddTagToContent. Its overloads add the language, and then
                ' the user together with the language.
                Return TagsAPI.AddTagToCommunityGroup(tagText, groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a community group
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the community group</param>
        ''' <param name="groupId">Id of the community group to which the tag is being added</param>
        ''' <param name="languageId">ID of the language for which to base the tag text</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToCommunityGroup(tagText As String, groupId As Long, languageId As Integer) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.AddTagToCommunityGroup(tagText, groupId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a community group
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the community group</param>
        ''' <param name="groupId">Id of the community group to which the tag is being added</param>
        ''' <param name="userId">ID of the user adding this tag</param>
        ''' <param name="languageId">ID of the language for which to base the tag text</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToCommunityGroup(tagText As String, groupId As Long, userId As Long, languageId As Integer) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.AddTagToCommunityGroup(tagText, groupId, userId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to an object
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the object</param>
        ''' <param name="objectId">Id of the object to which the tag is being added</param>
        ''' <param name="objectType">Type of object being tagged</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToObject(tagText As String, objectId As Long, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes) As TagData
            Try
                TagsAPI = TagsAPIInstance
                ' objectType says what kind of item objectId refers to. The same numeric id under
                ' a different type addresses a different item.
                Return TagsAPI.AddTagToObject(tagText, objectId, objectType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to an object
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the object</param>
        ''' <param name="objectId">Id of the object to which the tag is being added</param>
        ''' <param name="objectType">Type of object being tagged</param>
        ''' <param name="userId">ID of the user adding this tag</param>
        ''' <param name="languageId">ID of the language for which to base the tag text</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToObject(tagText As String, objectId As Long, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes, userId As Long, languageId As Integer) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.AddTagToObject(tagText, objectId, objectType, userId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to an object
        ''' </summary>
        ''' <param name="tagId">Id of the tag to add to the object</param>
        ''' <param name="objectId">Id of the object to which the tag is being added</param>
        ''' <param name="objectType">Type of object being tagged</param>
        ''' <param name="userId">ID of the user adding this tag</param>
        ''' <param name="languageId">ID of the language for which to base the tag text</param>
        Public Sub AddTagToObject(tagId As Long, objectId As Long, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes, userId As Long, languageId As Integer)
            Try
                TagsAPI = TagsAPIInstance
                ' Links an existing tag by id rather than by text, so no TagData comes back. An
                ' unknown tagId is left for the service to handle.
                TagsAPI.AddTagToObject(tagId, objectId, objectType, userId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Sub

        ''' <summary>
        ''' Associates a tag to a user
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the user</param>
        ''' <param name="userId">Id of the user to whom the tag is being added</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToUser(tagText As String, userId As Long) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.AddTagToUser(tagText, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a user
        ''' </summary>
        ''' <param name="tagText">Text of the tag to add to the user</param>
        ''' <param name="userId">Id of the user to whom the tag is being added</param>
        ''' <param name="languageId">ID of the language for which to base the tag text</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function AddTagToUser(tagText As String, userId As Long, languageId As Integer) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.AddTagToUser(tagText, userId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Associates a tag to a user
        ''' </summary>
        ''' <param name="tagId">Id of the tag to add to the user</param>
        ''' <param name="userId">Id of the user to whom the tag is being added</param>
        Public Sub AddTagToUser(tagId As Long, userId As Long)
            Try
                TagsAPI = TagsAPIInstance
                ' Id-based counterpart of the text overloads. It returns nothing, unlike the
                ' overloads that take tag text.
                TagsAPI.AddTagToUser(tagId, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Sub

        ''' <summary>
        ''' Saves the specific tag as a default for the specific language on the object type
        ''' </summary>
        ''' <param name="tagText">The text of the tag being saved as a default.</param>
        ''' <param name="languageId">The language ID of the parent content</param>
        ''' <param name="objectType">The object type that the tag is bound to</param>
        ''' <returns>The <see cref="Jallavik.Cms.Community.TagData"/> object.</returns>
        Public Function SaveTagAsDefault(tagText As String, languageId As Integer, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes) As TagData
            Try
                TagsAPI = TagsAPIInstance
                ' The default is saved for this combination of text, language and object type.
                Return TagsAPI.SaveTagAsDefault(tagText, languageId, objectType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Removes the specific tag as a default for the specific language on the object type
        ''' </summary>
        ''' <param name="tagText">The text of the tag being removed as a default.</param>
        ''' <param name="languageId">The language ID of the parent content</param>
        ''' <param name="objectType">The object type that the tag is bound to</param>
        Public Sub RemoveTagAsDefault(tagText As String, languageId As Integer, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes)
            Try
                TagsAPI = TagsAPIInstance
                ' Takes the same three values as SaveTagAsDefault.
                TagsAPI.RemoveTagAsDefault(tagText, languageId, objectType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes a tag from the database
        ''' </summary>
        ''' <param name="tagId">The ID of the tag</param>
        ''' <returns><see cref="Boolean"/></returns>
        Public Function DeleteTagById(tagId As Long) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                ' Removes the tag record itself. The DeleteTagsOn... methods only detach tags from
                ' an item.
                Return TagsAPI.DeleteTagById(tagId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Deletes a Tag from the content/user/group
        ''' </summary>
        ''' <param name="tagID">ID of the tag that will be deleted from the specific object</param>
        ''' <param name="ObjectID">ID of the object that the tag will be decoupled from. This could be a Content ID, group ID or User ID.</param>
        ''' <param name="ObjectType">Type of the object that the tag will be decoupled from. The valid object types include Content, User and Community Group.</param>
        ''' <param name="userId">The ID of the user that is decoupling the tag.</param>
        ''' <returns><see cref="Boolean"/>TRUE if the operation was a success, FALSE otherwise</returns>
        Public Function DeleteTagOnObject(tagID As Long, ObjectID As Long, ObjectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes, userId As Long) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                ' Detaches one tag from one item and leaves the tag record in place.
                Return TagsAPI.DeleteTagOnObject(tagID, ObjectID, ObjectType, userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Decouples all tags from a user without actually deleting the tags.
        ''' </summary>
        ''' <param name="userId">ID of the user whose tags we want to remove</param>
        ''' <returns><see cref="Boolean"/></returns>
        Public Function DeleteTagsOnUser(userId As Long) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                ' Calls a different service method from DeleteTagsByUser, even though both take
                ' only a user id.
                Return TagsAPI.DeleteTagsOnUser(userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Decouples all tags from a content item
        ''' </summary>
        ''' <param name="contentId">ID of the content whose tags we want to remove</param>
        ''' <returns><see cref="Boolean"/></returns>
        Public Function DeleteTagsOnContent(contentId As Long) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.DeleteTagsOnContent(contentId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Decouples all tags from a community group
        ''' </summary>
        ''' <param name="groupId">ID of the group whose tags we want to remove</param>
        ''' <returns><see cref="Boolean"/></returns>
        Public Function DeleteTagsOnCommunityGroup(groupId As Long) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.DeleteTagsOnCommunityGroup(groupId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Decouples all tags from an object
        ''' </summary>
        ''' <param name="objectId">ID of the object whose tags we want to remove</param>
        ''' <param name="objectType">Type of object tag removal</param>
        ''' <returns><see cref="Boolean"/></returns>
        Public Function DeleteTagsOnObject(objectId As Long, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                ' General form of the content, user and group variants above, which fix the object
                ' type.
                Return TagsAPI.DeleteTagsOnObject(objectId, objectType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Decouples all tags associated with a user without actually deleting the tags.
        ''' </summary>
        ''' <param name="userId">ID of the user whose tags we want to remove</param>
        ''' <returns><see cref="Boolean"/></returns>
        Public Function DeleteTagsByUser(userId As Long) As Boolean
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.DeleteTagsByUser(userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Updates a tag
        ''' </summary>
        ''' <param name="tag">The <see cref="TagData"/> object being edited</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function EditTag(ByRef tag As TagData) As TagData
            Try
                TagsAPI = TagsAPIInstance
                ' ByRef like AddTag. The updated tag is also returned.
                Return TagsAPI.EditTag(tag)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a collection of content related to the content by tagging
        ''' </summary>
        ''' <param name="contentId">Id of the content</param>
        ''' <returns><see cref="ContentData"/> array</returns>
        Public Function GetAllTagRelatedContent(contentId As Long) As ContentData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetAllTagRelatedContent(contentId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a collection of users related to the user by tagging
        ''' </summary>
        ''' <param name="userId">Id of the user</param>
        ''' <returns><see cref="UserData"/> array</returns>
        Public Function GetAllTagRelatedUsers(userId As Long) As UserData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetAllTagRelatedUsers(userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a collection of all tags
        ''' </summary>
        ''' <param name="pagingInfo">Paging information</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetAllTags(pagingInfo As PagingInfo) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                ' pagingInfo must not be Nothing, because its members are read before the service
                ' is called. Nothing throws NullReferenceException, and the Finally still restores
                ' the user. If the service takes the total ByRef, Visual Basic copies the result
                ' back into pagingInfo.TotalRecords after the call.
                Return TagsAPI.GetAllTags(pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalRecords)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a collection of all tags (filter with the passed in request object)
        ''' </summary>
        ''' <param name="request">The <see cref="TagRequestData"/> object representing the tag request</param>
        ''' <param name="totalTags">Total number of tags</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetAllTags(request As TagRequestData, ByRef totalTags As Integer) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                ' totalTags is ByRef, so the service can hand back the matching count alongside
                ' the returned tags.
                Return TagsAPI.GetAllTags(request, totalTags)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns all default tags for the object requested from the database
        ''' </summary>
        ''' <param name="objectType">The object type that the tag is bound to</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetDefaultTags(objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetDefaultTags(objectType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns all default tags for the object and language requested from the database
        ''' </summary>
        ''' <param name="objectType">The object type that the tag is bound to</param>
        ''' <param name="languageId">The language ID of the parent object</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetDefaultTags(objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes, languageId As Integer) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                ' Language-filtered form of the overload above.
                Return TagsAPI.GetDefaultTags(objectType, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a tag representing the tagId passed in
        ''' </summary>
        ''' <param name="tagId">The ID of the tag</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function GetTagByID(tagId As Long) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetTagByID(tagId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a tag based on the tag text passed in
        ''' </summary>
        ''' <param name="tagText">Tag text</param>
        ''' <returns><see cref="TagData"/></returns>
        Public Function GetTagByName(tagText As String) As TagData
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetTagByName(tagText)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns a TagCloud based on the settings passed in the TagCloudRequestData object
        ''' </summary>
        ''' <param name="request">The request settings to be used to render a TagCloud</param>
        ''' <param name="totalTags">Total number of tags</param>
        ''' <returns><see cref="TagCloud"/></returns>
        Public Function GetTagCloud(request As TagCloudRequestData, ByRef totalTags As Integer) As TagCloud
            Try
                TagsAPI = TagsAPIInstance
                ' totalTags is filled in the same way as in GetAllTags.
                Return TagsAPI.GetTagCloud(request, totalTags)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function


        ''' <summary>
        ''' Returns all tags for the content represented by contentId from the database
        ''' </summary>
        ''' <param name="contentId">Id of the content we want tags for</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetTagsForContent(contentId As Long) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetTagsForContent(contentId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns all tags for the object represented by objectId from the database
        ''' </summary>
        ''' <param name="objectId">Id of the object we want tags for</param>
        ''' <param name="objectType">Type of object containing the desired tags</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetTagsForObject(objectId As Long, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetTagsForObject(objectId, objectType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function


        ''' <summary>
        ''' Returns all tags for the object represented by objectId from the database
        ''' </summary>
        ''' <param name="objectId">Id of the object we want tags for</param>
        ''' <param name="objectType">Type of object containing the desired tags</param>
        ''' <param name="languageId">Language ID of the parent content</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetTagsForObject(objectId As Long, objectType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes, languageId As Integer) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                ' Language-filtered form of the two-argument overload.
                Return TagsAPI.GetTagsForObject(objectId, objectType, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function


        ''' <summary>
        ''' Returns all tags for the user represented by userId from the database
        ''' </summary>
        ''' <param name="userId">ID of the user</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetTagsForUser(userId As Long) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetTagsForUser(userId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

        ''' <summary>
        ''' Returns all tags for the user represented by userId from the database
        ''' </summary>
        ''' <param name="userId">ID of the user</param>
        ''' <param name="languageId">ID of the language for which to get tags</param>
        ''' <returns><see cref="TagData"/> array</returns>
        Public Function GetTagsForUser(userId As Long, languageId As Integer) As TagData()
            Try
                TagsAPI = TagsAPIInstance
                Return TagsAPI.GetTagsForUser(userId, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Tags)
            End Try
        End Function

#End Region


    End Class
End Namespace
