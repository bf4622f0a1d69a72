/*
 * Client-side proxy for activities on ActivityService.svc. Most members pass their arguments
 * straight to ServiceInstance and return its result without calling CloseService. Only GetList,
 * and the path in GetListRef for criteria that are not ActivityCriteria, wrap the call in
 * try/finally with CloseService. Add writes the returned Id back onto the caller's object. The
 * explicit IActivity.GetList goes through the explicit GetListRef, which sends ActivityCriteria to
 * the public GetList so the total record count lands on the caller's PagingInfo. The site-scoped
 * publishing and email-reply checks and toggles pass siteId through unchanged, including its
 * default of 0.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.Practices.Unity;
using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Services.Activity
{
    public class ActivityServiceClient : ServiceClient<IActivity>, IActivity, ICmsObject
    {
        [InjectionConstructor]
        public ActivityServiceClient() : base("ActivityService.svc") {}

        public ActivityServiceClient(string authenticationToken) : base("ActivityService.svc", authenticationToken) {}

        public ActivityData Add(ActivityData activity)
        {
            var tempActivity = ServiceInstance.Add(activity);
            // Keeps the caller's object in step with the stored record: a returned Id of 7 is
            // written onto the argument, so later Update or Delete calls made with that same
            // instance carry the key.
            activity.Id = tempActivity.Id;
            return tempActivity;
        }

        public ActivityData Update(ActivityData activity)
        {
            return ServiceInstance.Update(activity);
        }

        public void Delete(long id)
        {
            ServiceInstance.Delete(id);
        }

        public ActivityData GetItem(long id)
        {
            return ServiceInstance.GetItem(id);
        }

        public List<ActivityData> GetList(ActivityCriteria criteria)
        {
            try
            {
                // The cast gives a variable of the exact Criteria<ActivityProperty> type, which a
                // ref argument requires.
                var tmpCriteria = (Criteria<ActivityProperty>)criteria;
                var result = ServiceInstance.GetListRef(ref tmpCriteria);
                // Only the total record count is carried from the criteria the service hands back
                // to the caller's PagingInfo, which must be non-null here.
                criteria.PagingInfo.TotalRecords = tmpCriteria.PagingInfo.TotalRecords;

                return result;
            }
            finally
            {
                CloseService();
            }
        }

        List<ActivityData> IActivity.GetListRef(ref Criteria<ActivityProperty> criteria)
        {
            // An ActivityCriteria goes through GetList; any other criteria goes to the service as
            // it is.
            var activityCriteria = criteria as ActivityCriteria;
            if (activityCriteria != null)
            {
                return GetList(activityCriteria);
            }
            try
            {
                return ServiceInstance.GetListRef(ref criteria);
            }
            finally
            {
                CloseService();
            }
        }

        List<ActivityData> IActivity.GetList(Criteria<ActivityProperty> criteria)
        {
            // The cast to IActivity is needed to reach the explicit GetListRef. Because criteria
            // is a by-value parameter, any replacement made through ref stays local and never
            // reaches the caller's variable.
            return ((IActivity)this).GetListRef(ref criteria);
        }

        public List<ActivityData> GetListForUser(long userId, PagingInfo pagingInfo, int returnCommentCount)
        {
            return ServiceInstance.GetListForUser(userId, pagingInfo, returnCommentCount);
        }

        public void UpdateActivityMessage(long activityId, int languageId, string message)
        {
            ServiceInstance.UpdateActivityMessage(activityId, languageId, message);
        }

        public void AddActivityMessage(long activityId, int languageId, string message)
        {
            ServiceInstance.AddActivityMessage(activityId, languageId, message);
        }

        public CmsMessageDataCollection PrepareActivityTemplateMessages(ActivityData activity)
        {
            return ServiceInstance.PrepareActivityTemplateMessages(activity);
        }

        public void Publish(ActivityData activity)
        {
            ServiceInstance.Publish(activity);
        }

        public CmsMessageDataCollection GetActivityMessageTemplateCollection(ActivityData activity)
        {
            return ServiceInstance.GetActivityMessageTemplateCollection(activity);
        }

        /// <summary>
        /// Each read of this property is a separate service call; the value is not cached here.
        /// </summary>
        public bool IsActivityPublishingEnabled
        {
            get { return ServiceInstance.IsActivityPublishingEnabled; }
        }

        /// <summary>
        /// A siteId of 0, the default, is sent to the service as is, and the service decides what
        /// that value selects.
        /// </summary>
        public bool IsSiteActivityPublishingEnabled(long siteId = 0)
        {
            return ServiceInstance.IsSiteActivityPublishingEnabled(siteId);
        }

        public void EnableActivityPublishing(long siteId = 0)
        {
            ServiceInstance.EnableActivityPublishing(siteId);
        }

        public void DisableActivityPublishing(long siteId = 0)
        {
            ServiceInstance.DisableActivityPublishing(siteId);
        }

        public bool IsActivityEmailReplyEnabled
        {
            get { return ServiceInstance.IsActivityEmailReplyEnabled; }
        }

        public bool IsSiteActivityEmailReplyEnabled(long siteId = 0)
        {
            return ServiceInstance.IsSiteActivityEmailReplyEnabled(siteId);
        }

        public void EnableActivityEmailReply(long siteId = 0)
        {
            ServiceInstance.EnableActivityEmailReply(siteId);
        }

        public void DisableActivityEmailReply(long siteId = 0)
        {
            ServiceInstance.DisableActivityEmailReply(siteId);
        }

        public void PurgeActivity(DateTime purgeDate)
        {
            ServiceInstance.PurgeActivity(purgeDate);
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            set
            {
                RequestInformation = value;
            }
            get
            {
                return RequestInformation;
            }
        }

    }
}
