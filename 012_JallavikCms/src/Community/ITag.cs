namespace Jallavik.Cms.Community
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// For Internal Use Only
    /// 
    /// This interface defines the contract for the Tag class. All Tag classes must implement this interface.
    /// </summary>
    public interface ITag : ICmsObject
    {
        /// <summary>
        /// Internal tag contract. Delete members differ by scope: all tags by a user, all tags on
        /// an object, a tag everywhere, one user's tag on one object, or a user's tag.
        /// </summary>
        void DeleteAllTagsByUser(long userId);

        void DeleteAllTagsOnObject(long objectId, EkEnumeration.CMSObjectTypes objectType);

        void DeleteTag(long tagId);

        void DeleteTagOnObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId);

        void DeleteUserTag(long tagId, long userId);

        /// <summary>
        /// Without languageId, the language used is decided by the implementation. The overload
        /// below fixes the language explicitly.
        /// </summary>
        Collection<TagData> GetObjectTags(long objectId, EkEnumeration.CMSObjectTypes objectType);

        Collection<TagData> GetObjectTags(long objectId, EkEnumeration.CMSObjectTypes objectType, int languageId);

        /// <summary>
        /// There are three GetTag lookups: by text with a language, by text alone, or by id.
        /// </summary>
        TagData GetTag(string text, int languageId);

        TagData GetTag(string text);

        TagData GetTag(long tagId);

        /// <summary>
        /// totalRecords is an out value because the returned page can be smaller than the full
        /// match count.
        /// </summary>
        TagCloud GetTagCloud(TagCloudRequestData request, out int totalRecords);

        Collection<TagData> GetTags(TagRequestData requestData, out int totalRecords);

        /// <summary>
        /// Returns the tag's id as a long instead of the saved TagData.
        /// </summary>
        long SaveTag(TagData tagData);

        /// <summary>
        /// Overloads that take tag text return the resulting TagData. The overload that takes a
        /// tagId returns nothing.
        /// </summary>
        TagData TagObject(string tagText, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, int languageId);

        void TagObject(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId);

        TagData TagObject(string tagText, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId);

        Collection<UserData> GetRelatedUsers(long userId);

        /// <summary>
        /// Gets all users with the same tags as the given user
        /// </summary>
        Collection<UserData> GetRelatedUsers(long userId, int languageId);

        /// <summary>
        /// Gets all content related to the given content based on the associated tags
        /// </summary>
        Collection<ContentData> GetRelatedContent(long contentId);

        Collection<ContentData> GetRelatedContent(long contentId, int languageId);

        /// <summary>
        /// Maps each object type to a count, for a single tag.
        /// </summary>
        Dictionary<EkEnumeration.CMSObjectTypes, long> GetTagStatistics(long tagId);

        Collection<long> GetRelatedObjectsByTag(long tagId, EkEnumeration.CMSObjectTypes objectType);
    }
}
