namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    /// <summary>
    /// Defines the TagManager contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TagData))]
    [ServiceKnownType(typeof(TagCriteria))]
    [ServiceKnownType(typeof(TagProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    [ServiceKnownType(typeof(EkEnumeration.CMSObjectTypes))]
    [ServiceKnownType(typeof(TagTypes))]
    public interface ITagManager : ICmsObject
    {
        /// <summary>
        /// Adds a new tag
        /// </summary>
        /// <param name="tagData">The tag data</param>
        /// <returns>The newly created tag</returns>
        [OperationContract(Action = "Add")]
        TagData Add(TagData tagData);

        /// <summary>
        /// Updates a tag
        /// </summary>
        /// <param name="tagData">The tag data</param>
        /// <returns>The updated tag</returns>
        [OperationContract(Action = "Update")]
        TagData Update(TagData tagData);

        /// <param name="id">The ID of the tag</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <param name="id">The ID of the tag</param>
        [OperationContract(Action = "GetItem")]
        TagData GetItem(long id);

        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetList")]
        List<TagData> GetList(TagCriteria criteria);

        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<TagData> GetListRef(ref TagCriteria criteria);

        /// <summary>
        /// Returns the tag id as a long. The object is identified by ObjectId and objectType.
        /// </summary>
        [OperationContract(Action = "TagObject")]
        long TagObject(string tag, long ObjectId, EkEnumeration.CMSObjectTypes objectType);

        /// <summary>
        /// The out parameter becomes part of the WCF reply message, so remote callers receive
        /// totalRecords alongside the cloud.
        /// </summary>
        [OperationContract(Action = "GetTagCloud")]
        TagCloud GetTagCloud(TagCloudRequestData request, out int totalRecords);

        /// <summary>
        /// Lists the tags on one object. Unlike GetList, it takes no criteria or paging.
        /// </summary>
        [OperationContract(Action = "GetTags")]
        List<TagData> GetTags(long objectId, EkEnumeration.CMSObjectTypes objectType);
    }
}
