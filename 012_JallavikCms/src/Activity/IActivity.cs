/*
 * Declares the WCF service contract for activity records. It covers adding, updating, deleting,
 * reading and listing ActivityData, localized activity messages, publishing, and per-site switches
 * for activity publishing and email reply. It extends ICmsObject, so every implementation also
 * carries request information. The ServiceKnownType attributes let the data contract serializer
 * carry the criteria, property enum and message collection types across the wire. Each operation
 * has an explicit Action string, which client and service must agree on.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Activity
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(Jallavik.Cms.Activity.ActivityData))]
    [ServiceKnownType(typeof(Jallavik.Cms.Common.Criteria<ActivityProperty>))]
    [ServiceKnownType(typeof(Jallavik.Cms.Activity.ActivityCriteria))]
    [ServiceKnownType(typeof(Jallavik.Cms.Activity.ActivityProperty))]
    [ServiceKnownType(typeof(Jallavik.Cms.Messaging.CmsMessageDataCollection))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface IActivity : ICmsObject
    {
        [OperationContract(Action = "Add")]
        ActivityData Add(ActivityData activity);

        [OperationContract(Action = "Update")]
        ActivityData Update(ActivityData activity);

        [OperationContract(Action = "Delete")]
        void Delete(long id);

        [OperationContract(Action = "GetItem")]
        ActivityData GetItem(long id);
        
        [OperationContract(Action = "GetList")]
        List<ActivityData> GetList(Criteria<ActivityProperty> criteria);

        /// <summary>
        /// The criteria is a ref parameter, so under WCF it is sent and also returned, and the
        /// caller sees any change the service made to it. The operation is exposed as
        /// GetListInternal, not as the method name.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<ActivityData> GetListRef(ref Criteria<ActivityProperty> criteria);

		[OperationContract(Action="GetListForUser")]
		List<ActivityData> GetListForUser(long userId, PagingInfo pagingInfo, int returnCommentCount);

        [OperationContract(Action = "UpdateActivityMessage")]
        void UpdateActivityMessage(long activityId, int languageId, string message);

        [OperationContract(Action = "AddActivityMessage")]
        void AddActivityMessage(long activityId, int languageId, string message);

        [OperationContract(Action = "PrepareActivityTemplateMessages")]
        Messaging.CmsMessageDataCollection PrepareActivityTemplateMessages(ActivityData activity);

        [OperationContract(Action = "Publish")]
        void Publish(ActivityData activity);

        [OperationContract(Action = "GetActivityMessageTemplateCollection")]
        Messaging.CmsMessageDataCollection GetActivityMessageTemplateCollection(ActivityData activity);

        /// <summary>
        /// Only the getter is marked as an operation, and its Action gives it the wire name.
        /// </summary>
        bool IsActivityPublishingEnabled { [OperationContract(Action = "IsActivityPublishingEnabled")]get; }

        /// <summary>
        /// The C# compiler fills in the default of 0 at each call site that omits siteId; what 0
        /// selects is left to the implementation.
        /// </summary>
        [OperationContract(Action = "IsSiteActivityPublishingEnabled")]
        bool IsSiteActivityPublishingEnabled(long siteId = 0);

        [OperationContract(Action = "EnableActivityPublishing")]
        void EnableActivityPublishing(long siteId = 0);

        [OperationContract(Action = "DisableActivityPublishing")]
        void DisableActivityPublishing(long siteId = 0);

        bool IsActivityEmailReplyEnabled { [OperationContract(Action = "IsActivityEmailReplyEnabled")]get; }

        [OperationContract(Action = "IsSiteActivityEmailReplyEnabled")]
        bool IsSiteActivityEmailReplyEnabled(long siteId = 0);

        [OperationContract(Action = "EnableActivityEmailReply")]
        void EnableActivityEmailReply(long siteId = 0);

        [OperationContract(Action = "DisableActivityEmailReply")]
        void DisableActivityEmailReply(long siteId = 0);

        [OperationContract(Action = "PurgeActivity")]
        void PurgeActivity(DateTime purgeDate);
    }
}
