/*
 * WCF contract for adding, updating, deleting, fetching and listing activity types, with the same
 * shape as the activity comment contract.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Activity
{
    using global::Jallavik.Cms.Common;

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ActivityTypeData))]
    [ServiceKnownType(typeof(ActivityTypeCriteria))]
    [ServiceKnownType(typeof(ActivityTypeProperty))]
    [ServiceKnownType(typeof(global::Microsoft.VisualBasic.Collection))]
    public interface IActivityType : ICmsObject
    {
        /// <summary>
        /// With no Action set, WCF builds the action from the contract namespace, the interface
        /// name and the method name instead of the short explicit names used elsewhere.
        /// </summary>
        [OperationContract]
        ActivityTypeData Add(ActivityTypeData activityTypeData);

        [OperationContract]
        ActivityTypeData Update(ActivityTypeData activityTypeData);

        [OperationContract]
        void Delete(long id);

        [OperationContract]
        ActivityTypeData GetItem(long id);

        [OperationContract]
        List<ActivityTypeData> GetList(Criteria<ActivityTypeProperty> criteria);

        /// <summary>
        /// Published as GetListInternal; the ref criteria can come back changed to the caller.
        /// </summary>
        [OperationContract(Name="GetListInternal", Action = "GetListInternal")]
        List<ActivityTypeData> GetListRef(ref Criteria<ActivityTypeProperty> criteria);
    }
}
