/*
 * WCF contract for reading one user's activity stream and for pushing an activity into streams: to
 * all streams, to streams chosen from an id or a full ActivityData, or to a single user's stream.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Activity
{
    using global::Jallavik.Cms.Common;

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ActivityData))]
    [ServiceKnownType(typeof(ActivityProperty))]
    [ServiceKnownType(typeof(ActivityUserInfo))]
    [ServiceKnownType(typeof(ActivityCommentData))]
    [ServiceKnownType(typeof(ActivityCriteria))]
    [ServiceKnownType(typeof(global::Microsoft.VisualBasic.Collection))]
    public interface IActivityStream : ICmsObject
    {
        /// <summary>
        /// The generic property criteria filters the stream that belongs to the given user id.
        /// </summary>
        [OperationContract(Action = "GetUserActivityStream")]
        List<ActivityData> GetUserActivityStream(Criteria<ActivityProperty> criteria, long userId);

        [OperationContract(Action = "SendActivityToAllStreams")]
        void SendActivityToAllStreams(long activityId);

        /// <summary>
        /// Renamed on the wire because WCF needs a unique operation name for each overload, and
        /// this one shares its method name with the ActivityData version.
        /// </summary>
        [OperationContract(Name = "SendActivityToStreamsById", Action = "SendActivityToStreamsById")]
        void SendActivityToStreams(long activityId);

        [OperationContract(Action = "SendActivityToStreams")]
        void SendActivityToStreams(ActivityData activity);

        [OperationContract(Action = "SendActivityToUsersStream")]
        void SendActivityToUsersStream(long activityId, long userId);
    }
}
