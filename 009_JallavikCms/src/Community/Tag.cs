namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data.Common;
    using System.Linq;
    using System.Text.RegularExpressions;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community.Data;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Site;

    /// <summary>
    /// This class represents the tag class
    /// </summary>
    public class Tag : CmsBusinessObject, ITag, ICmsObject, ITagManager
    {
        private EkRequestInformation requestInformation;
        private TagDal tagDalInstance;

        /// <summary>
        /// Initializes a new instance of the <see cref="Tag" /> class.
        /// </summary>
        public Tag()
            : this( null )
        {
            requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            if ( requestInformation.ContentLanguage == -1 )
            {
                requestInformation.ContentLanguage = requestInformation.DefaultContentLanguage;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Tag"/> class.
        /// </summary>
        /// <param name="requestInformation">
        /// Specifies the requestInformation data
        /// </param>
        public Tag(EkRequestInformation requestInformation)
        {
            this.requestInformation = requestInformation;
        }

        /// <summary>
        /// Gets or sets the tag manager dal instance
        /// </summary>
        /// <exception cref="InvalidOperationException">
        /// Thrown when the RequestInformation has not been set.
        /// </exception>
        protected TagDal TagDal
        {
            get
            {
                if ( requestInformation == null )
                {
                    throw new InvalidOperationException( "RequestInformation must be set before the Tag methods can be fully used." );
                }

                if ( tagDalInstance == null )
                {
                    tagDalInstance = new TagDal( this.requestInformation );
                }

                return tagDalInstance;
            }

            set
            {
                tagDalInstance = value;
            }
        }

        public EkRequestInformation RequestInformation
        {
            get
            {
                return requestInformation;
            }

            set
            {
                requestInformation = value;
            }
        }

        /// <summary>
        /// Saves the specified tag into the content database
        /// </summary>
        /// <param name="tagData">
        /// A TagData object containing the tag's data.
        /// </param>
        ///  <returns>ObjectId</returns>
        ///  <exception cref="Jallavik.Cms.InvalidItemException">When tags is not valid</exception>
        public long SaveTag(TagData tagData)
        {
            bool update = tagData.Id > 0;
            Collection<string> errors = new Collection<string>();

            // Validate the tag
            if ( !IsTagValid( tagData.Text, errors ) )
            {
                EkException.ThrowException( new InvalidItemException( Errors.Tag_Invalid, errors ) );
            }

            tagData.Id = this.TagDal.SaveTag( tagData );

            if ( update )
            {
                OnUpdate( tagData, null );
            }
            else
            {
                OnAdd( tagData, null );
            }

            return tagData.Id;
        }

        /// <summary>
        /// Associates a tag with an object
        /// </summary>
        /// <param name="tagText">Contains the text of the tag to be associated</param>
        /// <param name="objectId">Id of the object the tag will be associated with</param>
        /// <param name="objectType">Type of the object the tag will be associated with</param>
        /// <param name="userId">Id of the user creating the tag association</param>
        /// <exception cref="Jallavik.Cms.InvalidItemException">When tags is not valid</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user does not have permissions to edit the tag</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user cannot edit the object the tag is being assigned to</exception>
        /// <returns>TagData</returns>
        public TagData TagObject(string tagText, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            return this.TagObject(tagText, objectId, objectType, userId, this.requestInformation.ContentLanguage);
        }

        /// <summary>
        /// Associates a tag with an object
        /// </summary>
        /// <param name="tagId">Contains the Id of the tag in the taglinkmap_tbl</param>
        /// <param name="objectId">Id of the object the tag will be associated with</param>
        /// <param name="objectType">Type of the object the tag will be associated with</param>
        /// <param name="userId">Id of the user creating the tag association</param>
        /// <exception cref="Jallavik.Cms.InvalidItemException">When tags is not valid</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user does not have permissions to edit the tag</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user cannot edit the object the tag is being assigned to</exception>
        public void TagObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            this.TagObject(tagId, objectId, objectType, userId, this.RequestInformation.ContentLanguage);
        }

        /// <summary>
        /// Associates a tag with an object
        /// </summary>
        /// <param name="tagId">Contains the Id of the tag in the taglinkmap_tbl</param>
        /// <param name="objectId">Id of the object the tag will be associated with</param>
        /// <param name="objectType">Type of the object the tag will be associated with</param>
        /// <param name="userId">Id of the user creating the tag association</param>
        /// <param name="languageId">Id of the language contents tag will be assigned</param>
        /// <exception cref="Jallavik.Cms.InvalidItemException">When tags is not valid</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user does not have permissions to edit the tag</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user cannot edit the object the tag is being assigned to</exception>
        public void TagObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, int languageId)
        {
            if (!this.CanEditUserTag(userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditUsersTag));
            }

            // check permissions
            if (!this.CanEditObject(objectType, objectId, userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditObject));
            }

            // set user id correctly for user and group tags
            if (objectType == EkEnumeration.CMSObjectTypes.User)
            {
                userId = objectId;
            }
            else if (objectType == EkEnumeration.CMSObjectTypes.CommunityGroup)
            {
                userId = 0;
            }

            Collection<string> errors = new Collection<string>();
            if (!this.IsObjectTagValid(objectId, objectType, tagId, errors))
            {
                EkException.ThrowException(new InvalidItemException(Errors.Tag_Invalid, errors));
            }

            this.TagDal.TagObject(tagId, objectId, objectType, userId);
            TagAssignmentData tagAssignmentData = new TagAssignmentData(new TagData(), objectId, objectType);
            this.OnAfterObjectTagged(tagAssignmentData, null);
        }

        /// <summary>
        /// Associates a tag with an object
        /// </summary>
        /// <param name="tagText">Contains the text of the tag to be associated</param>
        /// <param name="objectId">Id of the object the tag will be associated with</param>
        /// <param name="objectType">Type of the object the tag will be associated with</param>
        /// <param name="userId">Id of the user creating the tag association</param>
        /// <param name="languageId">Id of the language contents tag will be assigned</param>
        /// <returns>returns selectedTagData</returns>
        /// <exception cref="Jallavik.Cms.InvalidItemException">When tags is not valid</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user does not have permissions to edit the tag</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">The user cannot edit the object the tag is being assigned to</exception>
        public TagData TagObject(string tagText, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, int languageId)
        {
            Collection<string> errors = new Collection<string>();
            if (!this.IsTagValid(tagText, errors))
            {
                EkException.ThrowException(new InvalidItemException(Errors.Tag_Invalid, errors));
            }

            if (!this.IsObjectTagValid(objectId, objectType, tagText, errors))
            {
                EkException.ThrowException(new InvalidItemException(Errors.Tag_Invalid, errors));
            }

            if (!this.CanEditUserTag(userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditUsersTag));
            }

            // check permissions
            if (!this.CanEditObject(objectType, objectId, userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditObject));
            }

            // set user id correctly for user and group tags
            if (objectType == EkEnumeration.CMSObjectTypes.User)
            {
                userId = objectId;
            }
            else if (objectType == EkEnumeration.CMSObjectTypes.CommunityGroup)
            {
                userId = 0;
            }

            TagData selectedTagData = new TagData();
            selectedTagData.Id = this.TagDal.TagObject(tagText, languageId, objectId, objectType, userId);
            selectedTagData.LanguageId = languageId;
            TagAssignmentData tagAssignmentData = new TagAssignmentData(selectedTagData, objectId, objectType);
            this.OnAfterObjectTagged(tagAssignmentData, null);
            return selectedTagData;
        }

        /// <summary>
        /// Validates input data for tagging an object
        /// </summary>
        /// <param name="objectId">Id of the object being tagged</param>
        /// <param name="objectType">Type of the Object being tagged</param>
        /// <param name="tagId">Id of the tag to be assigned to the object</param>
        /// <param name="errors">Container for all items that are invalid</param>
        /// <returns>Returns a bool indicating whether the object tag is valid</returns>
        public bool IsObjectTagValid(long objectId, EkEnumeration.CMSObjectTypes objectType, long tagId, Collection<string> errors)
        {
            this.IsObjectValid(objectId, objectType, errors);

            return errors.Count == 0;
        }

        /// <summary>
        /// Validates input data for tagging an object
        /// </summary>
        /// <param name="objectId">Id of the object being tagged</param>
        /// <param name="objectType">Type of the Object being tagged</param>
        /// <param name="tagText">Text of the tag to be assigned to the object</param>
        /// <param name="errors">Container for all items that are invalid</param>
        /// <returns>Returns a bool indicating whether the object tag is valid</returns>
        public bool IsObjectTagValid(long objectId, EkEnumeration.CMSObjectTypes objectType, string tagText, Collection<string> errors)
        {
            this.IsObjectValid(objectId, objectType, errors);
            this.IsTagValid(tagText, errors);

            return errors.Count == 0;
        }

        /// <summary>
        /// Validates that an object exists
        /// </summary>
        /// <param name="objectId">Id of the object being tagged</param>
        /// <param name="objectType">Type of the Object being tagged</param>
        /// <param name="errors">Container for all items that are invalid</param>
        /// <returns>Returns a boolean indicating whether the object is valid</returns>
        private bool IsObjectValid(long objectId, EkEnumeration.CMSObjectTypes objectType, Collection<string> errors)
        {
            bool isValid = true;
            switch (objectType)
            {
                case EkEnumeration.CMSObjectTypes.User:
                    if (!this.TagDal.IsValidUser(objectId))
                    {
                        errors.Add("The user Id supplied is invalid.");
                        isValid = false;
                    }

                    break;

                case EkEnumeration.CMSObjectTypes.CommunityGroup:
                    if (!this.TagDal.IsValidCommunityGroup(objectId))
                    {
                        errors.Add("The community Group Id supplied is invalid.");
                        isValid = false;
                    }

                    break;

                case EkEnumeration.CMSObjectTypes.Content:
                    if (!this.TagDal.IsValidContent(objectId))
                    {
                        errors.Add("The content Id supplied is invalid.");
                        isValid = false;
                    }

                    break;

                case EkEnumeration.CMSObjectTypes.Library:
                    if (!this.TagDal.IsValidLibraryItem(objectId))
                    {
                        errors.Add("The library Id supplied is invalid.");
                        isValid = false;
                    }

                    break;

                case EkEnumeration.CMSObjectTypes.ForumMessage:
                    break;

                case EkEnumeration.CMSObjectTypes.BlogPost:
                    break;
            }

            return isValid;
        }

        /// <summary>
        /// Validates input data for tags
        /// </summary>
        /// <param name="tagText">Text for the tag to be validated</param>
        /// <param name="errors">Container for all items that are invalid</param>
        /// <returns>Returns a bool indicating whether the tag is valid</returns>
        public bool IsTagValid(string tagText, Collection<string> errors)
        {
            Regex regex = new Regex(@"[!""#$%&'()*+,./:;<=>?@[\\\]^`{|}~ ]+");

            if (regex.IsMatch(tagText))
            {
                errors.Add(Errors.Tag_AlphaNumericOnly);
            }

            if (tagText.Length > 100)
            {
                errors.Add(Errors.Tag_TextTooLong);
            }

            return errors.Count == 0;
        }

        public long TagObject(string tagText, long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.TagObject(tagText, objectId, objectType, this.RequestInformation.UserId, this.RequestInformation.ContentLanguage).Id;
        }

        /// <summary>
        /// Deletes a tag from all objects and from the taglinkmap_tbl and the tag_tbl
        /// </summary>
        /// <param name="tagId">Id of the the tag to be deleted</param>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user is not an admin</exception>
        public void DeleteTag(long tagId)
        {
            if (!this.IsAdmin())
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotDeleteTag));
            }

            this.OnBeforeDelete(tagId, null);
            this.TagDal.DeleteTag(tagId);
            this.OnDelete(tagId, null);
        }

        /// <summary>
        /// Deletes a user's tags from all objects
        /// </summary>
        /// <param name="tagId">Id of the tag to be deleted</param>
        /// <param name="userId">Id of the user to delete tags for</param>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user does not have permissions to edit a user's tags.</exception>
        public void DeleteUserTag(long tagId, long userId)
        {
            if (!this.CanEditUserTag(userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditUsersTag));
            }

            this.TagDal.DeleteUserTag(tagId, userId);
            this.OnAfterObjectTagDeleted(tagId, -1, EkEnumeration.CMSObjectTypes.Content, userId, null);
        }

        /// <summary>
        /// Deletes a user's tag on an object
        /// </summary>
        /// <param name="tagId">Id of the tag to be deleted</param>
        /// <param name="objectId">Id of the object being tagged</param>
        /// <param name="objectType">Type of the Object being tagged</param>
        /// <param name="userId">Id for the user</param>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user does not have permissions to edit a user's tags.</exception>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user does not have permissions to edit a the object.</exception>
        public void DeleteTagOnObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            if (!this.CanEditUserTag(userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditUsersTag));
            }

            if (!this.CanEditObject(objectType, objectId, userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditObject));
            }

            // set user id correctly for user and group tags
            if (objectType == EkEnumeration.CMSObjectTypes.User)
            {
                userId = objectId;
            }
            else if (objectType == EkEnumeration.CMSObjectTypes.CommunityGroup)
            {
                userId = 0;
            }

            this.TagDal.DeleteTagOnObject(tagId, objectId, objectType, userId);
            this.OnAfterObjectTagDeleted(tagId, objectId, objectType, userId, null);
        }

        /// <summary>
        /// Deletes all tags from an object
        /// </summary>
        /// <param name="objectId">Id of the object being tagged</param>
        /// <param name="objectType">Type of the Object being tagged</param>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user does not have permissions to edit an object.</exception>
        public void DeleteAllTagsOnObject(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            if (!this.CanEditObject(objectType, objectId, this.requestInformation.CallerId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditObject));
            }

            var languageId = 0;

            if (objectType == EkEnumeration.CMSObjectTypes.Content)
            {
                languageId = this.RequestInformation.ContentLanguage;
            }

            this.TagDal.DeleteAllTagsOnObject(objectId, objectType, languageId);
            this.OnAfterObjectTagDeleted(-1, objectId, objectType, -1, null);
        }

        /// <summary>
        /// Deletes all of a user's tags from an object
        /// </summary>
        /// <param name="objectId">Id of the object being tagged</param>
        /// <param name="objectType">Type of the Object being tagged</param>
        /// <param name="userId">Id for the user</param>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user does not have permissions to edit a user's tags.</exception>
        public void DeleteAllUserTagsOnObject(long objectId, EkEnumeration.CMSObjectTypes objectType, long userId)
        {
            if (!this.CanEditUserTag(userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditUsersTag));
            }

            this.TagDal.DeleteAllUserTagsOnObject(objectId, objectType, userId);
            this.OnAfterObjectTagDeleted(-1, objectId, objectType, userId, null);
        }

        /// <summary>
        /// Deletes all of a user's tags from everywhere
        /// </summary>
        /// <param name="userId">Id of the user to delete tags for</param>
        /// <exception cref="Jallavik.Cms.InvalidPermissionException">Thrown when the user does not have permissions to edit a user's tags.</exception>
        public void DeleteAllTagsByUser(long userId)
        {
            if (!this.CanEditUserTag(userId))
            {
                EkException.ThrowException(new InvalidPermissionException(Errors.Tags_CannotEditUsersTag));
            }

            this.TagDal.DeleteAllTagsByUser(userId);
            this.OnAfterObjectTagDeleted(-1, -1, EkEnumeration.CMSObjectTypes.Content, userId, null);
        }

        /// <summary>
        /// Retrieves a tag
        /// </summary>
        /// <param name="tagId">Id of the tag being retrieved</param>
        /// <returns>A TagData object of the tag</returns>
        public TagData GetTag(long tagId)
        {
            return this.TagDal.GetTagById(tagId);
        }

        /// <summary>
        /// Retrieves a tag
        /// </summary>
        /// <param name="text">Text of the tag being retrieved</param>
        /// <returns>A TagData object of the tag</returns>
        public TagData GetTag(string text)
        {
            return this.GetTag(text, this.RequestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a tag
        /// </summary>
        /// <param name="text">Text of the tag being retrieved</param>
        /// <param name="languageId">Id of the language</param>
        /// <returns>A TagData object of the tag</returns>
        public TagData GetTag(string text, int languageId)
        {
            return this.TagDal.GetTagByText(text, languageId);
        }

        /// <summary>
        /// Retrieves a count of the number of times a tag has been used
        /// </summary>
        /// <param name="tagId">Id of the tag being retrieved</param>
        /// <returns>The number of times a tag is used</returns>
        public Dictionary<EkEnumeration.CMSObjectTypes, long> GetTagStatistics(long tagId)
        {
            return this.TagDal.GetTagStatistics(tagId);
        }

        /// <summary>
        /// Retrieves a list of tags in the system
        /// </summary>
        /// <param name="requestData">Data specific to the request being made</param>
        /// <param name="totalRecords">Total records the query would return without paging</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetTags(TagRequestData requestData, out int totalRecords)
        {
            return this.TagDal.GetTags(requestData, out totalRecords);
        }

        /// <summary>
        /// Retrieves a list of related tags in the system
        /// </summary>
        /// <param name="tagId">Id of the tag to find related tags for</param>
        /// <param name="objectType">Type of the object to find related tags for</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetRelatedTags(long tagId, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.GetRelatedTags(tagId, objectType, this.requestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a list of related tags in the system
        /// </summary>
        /// <param name="tagId">Id of the tag to find related tags for</param>
        /// <param name="objectType">Type of the object to find related tags for</param>
        /// <param name="languageId">Id of the language to find related tags for</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetRelatedTags(long tagId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            return this.TagDal.GetRelatedTags(tagId, objectType, languageId);
        }

        /// <summary>
        /// Retrieves a list of related tags for the given text in the system
        /// </summary>
        /// <param name="tagText">The text of the tag to find related tags for</param>
        /// <param name="objectType">Type of the object to find related tags for</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetRelatedTags(string tagText, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.GetRelatedTags(tagText, objectType, this.requestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a list of related tags for the given text in the system
        /// </summary>
        /// <param name="tagText">The text of the tag to find related tags for</param>
        /// <param name="objectType">Type of the object to find related tags for</param>
        /// <param name="languageId">Id of the language to find related tags for</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetRelatedTags(string tagText, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            return this.TagDal.GetRelatedTags(tagText, objectType, languageId);
        }

        /// <summary>
        /// Retrieves a list of tags for the specified object
        /// </summary>
        /// <param name="objectId">Id of the object to find tags for</param>
        /// <param name="objectType">Type of the object to find tags for</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetObjectTags(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.GetObjectTags(objectId, objectType, this.RequestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a list of tags for the specified object
        /// </summary>
        /// <param name="objectId">Id of the object to find tags for</param>
        /// <param name="objectType">Type of the object to find tags for</param>
        /// <param name="languageId">Id of the language to find tags for</param>
        /// <returns>A collection of TagData objects</returns>
        public Collection<TagData> GetObjectTags(long objectId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            return this.TagDal.GetObjectTags(objectId, objectType, languageId);
        }

        /// <summary>
        /// Retrieves a list of tags displayed in a cloud format
        /// </summary>
        /// <param name="request">Data specific to the tag cloud request being made</param>
        /// <param name="totalRecords">Total records the query would return without paging</param>
        /// <returns>A TagCloud object of tags</returns>
        public TagCloud GetTagCloud(TagCloudRequestData request, out int totalRecords)
        {
            return this.TagDal.GetTagCloud(request, out totalRecords);
        }

        /// <summary>
        /// Retrieves a list of related objects in the system
        /// </summary>
        /// <param name="objectId">Id of the object to find related objects for</param>
        /// <param name="objectType">Type of the object to find related objects for</param>
        /// <returns>A Collection of content IDs</returns>
        public Collection<long> GetRelatedObjects(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.GetRelatedObjects(objectId, objectType, this.requestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a list of related objects in the system
        /// </summary>
        /// <param name="objectId">Id of the object to find related objects for</param>
        /// <param name="objectType">Type of the object to find related objects for</param>
        /// <param name="languageId">Id of the language to find related objects for</param>
        /// <returns>A Collection of content IDs</returns>
        public Collection<long> GetRelatedObjects(long objectId, EkEnumeration.CMSObjectTypes objectType, int languageId)
        {
            return this.TagDal.GetRelatedObjects(objectId, objectType, languageId);
        }

        /// <summary>
        /// Retrieves a list of related users in the system
        /// </summary>
        /// <param name="userId">User to find related users to</param>
        /// <returns>A Collection of UserData objects</returns>
        public Collection<UserData> GetRelatedUsers(long userId)
        {
            return this.GetRelatedUsers(userId, this.requestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a list of related users in the system
        /// </summary>
        /// <param name="userId">User to find related users to</param>
        /// <param name="languageId">Id of the language to find related users for</param>
        /// <returns>A Collection of UserData objects</returns>
        public Collection<UserData> GetRelatedUsers(long userId, int languageId)
        {
            return this.TagDal.GetRelatedUsers(userId, languageId);
        }

        /// <summary>
        /// Retrieves a list of related content in the system
        /// </summary>
        /// <param name="contentId">The content ID to get related content for</param>
        /// <returns>A Collection of ContentData objects</returns>
        public Collection<ContentData> GetRelatedContent(long contentId)
        {
            return this.GetRelatedContent(contentId, this.RequestInformation.ContentLanguage);
        }

        /// <summary>
        /// Retrieves a list of related content in the system
        /// </summary>
        /// <param name="contentId">The content ID to get related content for</param>
        /// <param name="languageId">Id of the language to find related content for</param>
        /// <returns>A Collection of ContentData objects</returns>
        public Collection<ContentData> GetRelatedContent(long contentId, int languageId)
        {
            return this.TagDal.GetRelatedContent(contentId, languageId);
        }

        /// <summary>
        /// Retrieves a list of related objects in the system
        /// </summary>
        /// <param name="tagId">Id of the tag to search for</param>
        /// <param name="objectType">Type of the object to find related objects for</param>
        /// <returns>A Collection of content IDs</returns>
        public Collection<long> GetRelatedObjectsByTag(long tagId, EkEnumeration.CMSObjectTypes objectType)
        {
            return this.TagDal.GetRelatedObjectsByTag(tagId, objectType);
        }

        /// <summary>
        /// Gets the tag manager extension strategy list
        /// </summary>
        protected List<TagStrategy> StrategyList
        {
            get
            {
                return ObjectFactory.GetStrategyList<TagStrategy>("Tag");
            }
        }

        /// <summary>
        /// Calls OnDelete in the TagManagerStrategy class.
        /// </summary>
        /// <param name="tagId">The Id of the deleted tag.</param>
        /// <param name="transaction">The DbTransaction in which the dal operation executes.</param>
        protected void OnDelete(long tagId, DbTransaction transaction)
        {
            foreach (TagStrategy strategy in this.StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(tagId, requestInformation, transaction);
                strategy.OnDelete(tagId, args);
            }
        }

        /// <summary>
        /// Calls OnBeforeDelete in the TagManagerStrategy class.
        /// </summary>
        /// <param name="tagId">The Id of the deleted tag.</param>
        /// <param name="transaction">The DbTransaction in which the dal operation executes.</param>
        protected void OnBeforeDelete(long tagId, DbTransaction transaction)
        {
            foreach (TagStrategy strategy in this.StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(tagId, requestInformation, transaction);
                strategy.OnBeforeDelete(tagId, args);
            }
        }

        /// <summary>
        /// Calls OnAdd in the TagManagerStrategy class.
        /// </summary>
        /// <param name="tagData">The TagData object being added.</param>
        /// <param name="transaction">The DbTransaction in which the dal operation executes.</param>
        protected void OnAdd(TagData tagData, DbTransaction transaction)
        {
            foreach (TagStrategy strategy in this.StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(tagData.Id, requestInformation, transaction);
                strategy.OnAdd(tagData, args);
            }
        }

        /// <summary>
        /// Calls OnUpdate in the TagManagerStrategy class.
        /// </summary>
        /// <param name="tagData">The TagData object being updated.</param>
        /// <param name="transaction">The DbTransaction in which the dal operation executes.</param>
        protected void OnUpdate(TagData tagData, DbTransaction transaction)
        {
            foreach (TagStrategy strategy in this.StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(tagData.Id, requestInformation, transaction);
                strategy.OnUpdate(tagData, args);
            }
        }

        /// <summary>
        /// Calls OnAfterObjectTagged in the TagManagerStrategy class.
        /// </summary>
        /// <param name="tagAssignmentData">The TagAssignmentData object being assigned.</param>
        /// <param name="transaction">The DbTransaction in which the dal operation executes.</param>
        protected void OnAfterObjectTagged(TagAssignmentData tagAssignmentData, DbTransaction transaction)
        {
            foreach (TagStrategy strategy in this.StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(tagAssignmentData.Tag.Id, requestInformation, transaction);
                strategy.OnAfterObjectTagged(tagAssignmentData, args);
            }
        }

        /// <summary>
        /// Calls OnAfterObjectTagDeleted in the TagManagerStrategy class.
        /// </summary>
        /// <param name="tagId">The Id of the deleted tag.</param>
        /// <param name="objectId">The Id of the object the tag is being removed from.</param>
        /// <param name="objectType">The CMSObjectTypes enum value of the object type being deleted.</param>
        /// <param name="userId">The user Id of the tag being deleted.</param>
        /// <param name="transaction">The DbTransaction in which the dal operation executes.</param>
        protected void OnAfterObjectTagDeleted(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, DbTransaction transaction)
        {
            foreach (TagStrategy strategy in this.StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(tagId, requestInformation, transaction);
                strategy.OnAfterObjectTagDeleted(tagId, objectId, objectType, userId, args);
            }
        }

        /// <summary>
        /// Determines if a user can edit an object
        /// </summary>
        /// <param name="objectType">Type of the object being tagged</param>
        /// <param name="objectId">Id of the object being edited</param>
        /// <param name="userId">Id of the user being checked</param>
        /// <returns>A value indicating whether or not a user has permissions to edit an object</returns>
        private bool CanEditObject(EkEnumeration.CMSObjectTypes objectType, long objectId, long userId)
        {
            bool isableToEdit = false;
            string permissionType = string.Empty;
            EkSite site = new EkSite( requestInformation);

            switch (objectType)
            {
                // Content Check
                case EkEnumeration.CMSObjectTypes.Content:
                    return true;

                // Content Metadata Check
                case EkEnumeration.CMSObjectTypes.ContentMetaData:
                    return true;

                // Library Item
                case EkEnumeration.CMSObjectTypes.Library:
                    return true;

                // Community User
                case EkEnumeration.CMSObjectTypes.User:
                    return this.CanEditUserTag(objectId);

                // CommunityGroup
                case EkEnumeration.CMSObjectTypes.CommunityGroup:
                    CommunityGroup group = new CommunityGroup(requestInformation);
                    if (group.IsGroupAdmin(objectId, userId) || IsInGroupAdminRole(requestInformation, userId))
                    {
                        return true;
                    }

                    permissionType = "users";
                    break;

                // Catch all for future use.
                default:
                    return true;
            }

            Hashtable perms = site.GetPermissions( objectId, 0 , permissionType);
            if (perms["IsAdmin"] != null)
            {
                isableToEdit = (bool)perms["IsAdmin"];
            }
            else if (perms["Edit"] != null)
            {
                isableToEdit = (bool)perms["Edit"];
            }

            return isableToEdit;
        }

        /// <summary>
        /// Determines if a user can edit a user's tags or if they can edit their own tags.
        /// </summary>
        /// <param name="tagUserId">Represents the user Id of the tag the user is attempting to modify.</param>
        /// <returns>A boolean value indicating whether the user is an admin, is the same user as the tag, or has permission to edit the tag.</returns>
        private bool CanEditUserTag(long tagUserId)
        {
            EkUserRW userRw = new EkUserRW(requestInformation);
            if ((!this.IsAdmin()) && (tagUserId != requestInformation.CallerId))
            {
                return userRw.IsARoleMember((long)EkEnumeration.CmsRoleIds.EditUserTag, requestInformation.CallerId, false);
            }

            return true;
        }

        /// <summary>
        /// Determines if the logged in user is an admin.
        /// </summary>
        /// <returns>A boolean value indicating whether the user is an admin or not.</returns>
        private bool IsAdmin()
        {
            EkSite site = new EkSite(requestInformation);
            Hashtable perms = site.GetPermissions(0, 0, "folder");

            return perms["IsAdmin"] != null && (bool)perms["IsAdmin"];
        }

        protected static bool IsInGroupAdminRole(EkRequestInformation requestInformation, long userId)
        {
            EkUserRW userRw = new EkUserRW(requestInformation);
            return userRw.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommunityGroupAdmin, requestInformation.CallerId, false);
        }

        /// <summary>
        /// Adds the specified tag definition, if the user user is logged in with sufficient rights.
        /// </summary>
        /// <param name="tagData">The TagData to add.</param>
        /// <returns>
        /// Added TagData.
        /// </returns>
        public TagData Add(TagData tagData)
        {
            Log.WriteStartMethod();
            try
            {
                this.CheckLogin();
                this.ValidateDataObject<TagData>(tagData);
                this.SaveTag(tagData);
                return tagData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the specified tag, if the user is logged in with sufficient rights.
        /// </summary>
        /// <param name="tagData">The data with which to update the tag.</param>
        /// <returns>
        /// Updated Taga data.
        /// </returns>
        public TagData Update(TagData tagData)
        {
            Log.WriteStartMethod();
            try
            {
                this.CheckLogin();
                this.ValidateDataObject<TagData>(tagData);
                this.SaveTag(tagData);
                return tagData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the tag with the specified ID, if the user is logged in and has sufficient rights.
        /// </summary>
        /// <param name="id">The ID of the tag to delete.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();
                this.DeleteTag(id);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a specific Tag.
        /// </summary>
        /// <param name="id">ID of the tag to retrieve.</param>
        /// <returns>Requested tag</returns>
        public TagData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                return GetTag(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves all tags that meet the specified criteria.
        /// </summary>
        /// <param name="criteria">A criteria object with which to filter tags.</param>
        /// <returns>A list of TagData objects for this site matching the filter.</returns>
        public List<TagData> GetList(TagCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return this.TagDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the tags.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        List<TagData> ITagManager.GetListRef(ref TagCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Retrieves all tags that a specific object has.
        /// </summary>
        /// <param name="objectId">Id of the object to retrieve tags for.</param>
        /// <param name="objectType">CMS data object type.</param>
        /// <returns>
        /// A list of tags this object has.
        /// </returns>
        public List<TagData> GetTags (long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return GetObjectTags(objectId, objectType).ToList();
        }

        #region private methods

        /// <summary>
        /// checks user login
        /// </summary>
        private void CheckLogin()
        {
            if (!IsAdmin() || ((RequestInformation.UserId > 0) && (RequestInformation.IsMembershipUser == 1)))
            {
                throw new Jallavik.Cms.Common.CmsException(GetMessage("com: user does not have permission"));
            }
        }

        #endregion
    }
}
