/*
 * Wraps ITagManager calls for TagService.svc. Each public method makes one call on ServiceInstance
 * and runs CloseService in a finally block. Add copies the returned Id onto the caller's object,
 * and GetList copies the record total back onto the caller's criteria. GetTagCloud returns its
 * total through an out parameter instead.
 */
namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Microsoft.Practices.Unity;

    public class TagServiceClient : ServiceClient<ITagManager>, ITagManager
    {
        /// <summary>
        /// Unity's constructor, passing only the service path.
        /// </summary>
        [InjectionConstructor]
        public TagServiceClient() : 
                base("TagService.svc")
        {
        }

        public TagServiceClient(String authenticationToken) : 
                base("TagService.svc", authenticationToken)
        {
        }

        public TagData Add(TagData tagData)
        {
            try
            {
                // The result must be non-null, since its Id is copied onto tagData next.
                var data = this.ServiceInstance.Add(tagData);

                tagData.Id = data.Id;

                return data;
            }
            finally
            {
                this.CloseService();
            }
        }

        public TagData Update(TagData tagData)
        {
            try
            {
                return this.ServiceInstance.Update(tagData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(Int64 id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public TagData GetItem(Int64 id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<TagData> GetList(TagCriteria criteria)
        {
            try
            {
                // Gives GetListRef a reference it may replace, leaving the caller's criteria
                // variable untouched.
                var outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                // Only the total is carried back. A service total of 40 makes
                // criteria.PagingInfo.TotalRecords read 40.
                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Interface route through GetList; the ref argument is not reassigned.
        /// </summary>
        List<TagData> ITagManager.GetListRef(ref TagCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Tags an object by tag text, object id and object type, and returns the Int64 the service
        /// produces.
        /// </summary>
        public Int64 TagObject(String tag, Int64 ObjectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                return this.ServiceInstance.TagObject(tag, ObjectId, objectType);
            }
            finally
            {
                this.CloseService();
            }
        }

        public TagCloud GetTagCloud(TagCloudRequestData request, out Int32 totalRecords)
        {
            try
            {
                // totalRecords is assigned by the service call itself. If that call throws, the
                // exception propagates after CloseService and the caller never reads the out
                // value.
                return this.ServiceInstance.GetTagCloud(request, out totalRecords);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<TagData> GetTags(Int64 objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                return this.ServiceInstance.GetTags(objectId, objectType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject view of the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
