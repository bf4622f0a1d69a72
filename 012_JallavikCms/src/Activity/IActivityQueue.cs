/*
 * WCF contract that adds Queue and Dequeue operations for ActivityData on top of
 * ICmsQueue<ActivityData>; unlike its sibling contracts it sets no session mode.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Activity
{
    using global::Jallavik.Cms.Common;

    [ServiceContract]
    public interface IActivityQueue : ICmsQueue<ActivityData>, ICmsObject
    {
        [OperationContract(Action = "Queue")]
        void Queue(ActivityData item);

        [OperationContract(Action = "Dequeue")]
        ActivityData Dequeue();
    }
}
