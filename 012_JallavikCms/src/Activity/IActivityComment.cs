/*
 * WCF contract for creating, updating, deleting and reading activity comments by long id, plus
 * listing them by criteria; sessions are allowed but not required.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Activity
{
    using global::Jallavik.Cms.Common;

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ActivityCommentData))]
    [ServiceKnownType(typeof(ActivityCommentCriteria))]
    [ServiceKnownType(typeof(ActivityCommentProperty))]
    [ServiceKnownType(typeof(global::Microsoft.VisualBasic.Collection))]
    public interface IActivityComment : ICmsObject
    {
        [OperationContract(Action = "Add")]
        ActivityCommentData Add(ActivityCommentData activitycommentData);

        [OperationContract(Action = "Update")]
        ActivityCommentData Update(ActivityCommentData activitycommentData);

        [OperationContract(Action = "Delete")]
        void Delete(long id);

        [OperationContract(Action = "GetItem")]
        ActivityCommentData GetItem(long id);

        [OperationContract(Action = "GetList")]
        List<ActivityCommentData> GetList(Criteria<ActivityCommentProperty> criteria);

        /// <summary>
        /// Published on the wire as GetListInternal; because criteria is passed by ref, the service
        /// can hand a changed criteria object back to the caller.
        /// </summary>
        [OperationContract(Name="GetListInternal", Action = "GetListInternal")]
        List<ActivityCommentData> GetListRef(ref Criteria<ActivityCommentProperty> criteria);
    }
}
