/*
 * Implements IRatingManager over the service for "RatingService.svc". Each method closes the
 * service in a finally block after its single forwarded call. Add and Update first stamp the
 * rating's VisitorId with ClientTellaraGUID from the base RequestInformation, which can also be
 * set through the explicit ICmsObject property at the end. GetList copies the service-reported
 * total record count back into the caller's PagingInfo. The remaining methods pass their arguments
 * through unchanged.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Community
{
    public class RatingServiceClient : ServiceClient<IRatingManager>, IRatingManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public RatingServiceClient()
            : base("RatingService.svc")
        {
        }

        public RatingServiceClient(string authenticationToken)
            : base("RatingService.svc", authenticationToken)
        {
        }

        public RatingData Add(RatingData ratingData)
        {
            try
            {
                // Any VisitorId the caller set is overwritten with the current request's
                // ClientTellaraGUID. If RequestInformation is null, this line throws
                // NullReferenceException before the service is called, and the finally still
                // closes the service.
                ratingData.VisitorId = base.RequestInformation.ClientTellaraGUID;

                return this.ServiceInstance.Add(ratingData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public RatingData Update(RatingData ratingData)
        {
            try
            {
                // Update stamps VisitorId the same way. A rating added under one client and then
                // updated under another is sent with the second client's value.
                ratingData.VisitorId = base.RequestInformation.ClientTellaraGUID;

                return this.ServiceInstance.Update(ratingData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long ratingId)
        {
            try
            {
                this.ServiceInstance.Delete(ratingId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public RatingData GetItem(long ratingId)
        {
            try
            {
                return this.ServiceInstance.GetItem(ratingId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<RatingData> GetList(RatingCriteria criteria)
        {
            try
            {
                var internalCriteria = criteria;
                // The ref call may give back a different criteria object. Only its TotalRecords is
                // carried into the caller's PagingInfo, and the caller's criteria reference stays
                // the same.
                var result = ((IRatingManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Routes the ref form through GetList, so it gets the same total copy-back without
        /// reassigning the caller's variable.
        /// </summary>
        List<RatingData> IRatingManager.GetListRef(ref RatingCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public RatingStatisticData GetStatistics(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            try
            {
                return this.ServiceInstance.GetStatistics(objectId, objectType);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate)
        {
            try
            {
                // The object id, type and date range go to the service unchanged. This client does
                // not check that startDate precedes endDate.
                this.ServiceInstance.Purge(objectId, objectType, startDate, endDate);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, DateTime startDate, DateTime endDate, EkEnumeration.RatingState ratingState)
        {
            try
            {
                // This overload also forwards a RatingState and otherwise behaves the same as the
                // four-argument Purge.
                this.ServiceInstance.Purge(objectId, objectType, startDate, endDate, ratingState);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Backed by the base class's RequestInformation, the same value Add and Update read
        /// ClientTellaraGUID from.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
