/*
 * Implements IContentRatingManager over the service for "ContentRatingService.svc". Each method
 * forwards one call inside try/finally and closes the service afterwards, even when the call
 * throws. Add stores the service-assigned Id on the caller's ContentRatingData. GetList passes the
 * criteria by ref and copies the reported total record count into the caller's PagingInfo. The
 * explicit GetListRef goes back through GetList, and RequestInformation maps onto the base class
 * property.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Content
{
    public class ContentRatingServiceClient : ServiceClient<IContentRatingManager>, IContentRatingManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public ContentRatingServiceClient()
            : base("ContentRatingService.svc")
        {
        }

        public ContentRatingServiceClient(string authenticationToken)
            : base("ContentRatingService.svc", authenticationToken)
        {
        }

        public ContentRatingData Add(ContentRatingData contentRating)
        {
            try
            {
                var result = this.ServiceInstance.Add(contentRating);
                // The Id is copied because the result is not assumed to be the object passed in.
                // The caller's rating can then be updated or deleted by that Id.
                contentRating.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentRatingData Update(ContentRatingData contentRating)
        {
            try
            {
                return this.ServiceInstance.Update(contentRating);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long contentRatingId)
        {
            try
            {
                this.ServiceInstance.Delete(contentRatingId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentRatingData GetItem(long contentRatingId)
        {
            try
            {
                return this.ServiceInstance.GetItem(contentRatingId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentRatingData> GetList(ContentRatingCriteria criteria)
        {
            try
            {
                // This local can be reassigned by the service's GetListRef. The caller's criteria
                // is written only through the TotalRecords copy on the next line.
                var internalCriteria = criteria;
                var result = ((IContentRatingManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The ref form calls GetList with the value, so the caller's variable is left pointing at
        /// its own criteria, whose total GetList has already updated.
        /// </summary>
        List<ContentRatingData> IContentRatingManager.GetListRef(ref ContentRatingCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public void Purge(long contentId, DateTime startDate, DateTime endDate)
        {
            try
            {
                // The content id and both dates are forwarded unchanged. No check that startDate
                // precedes endDate happens here.
                this.ServiceInstance.Purge(contentId, startDate, endDate);
            }
            finally
            {
                this.CloseService();
            }
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
