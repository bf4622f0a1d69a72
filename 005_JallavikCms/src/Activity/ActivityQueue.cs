/*
 * Publishes activities to a queue and reads them back, handing both steps to ActivityDal. Queue
 * passes the item to ActivityDal.Publish, and Dequeue returns whatever ActivityDal.GetNextMessage
 * yields. The DAL is built on first use from RequestInformation.
 */
using Jallavik.Cms.Activity.DataIO;
using Jallavik.Cms.Common;
using System.Collections.Generic;

namespace Jallavik.Cms.Activity
{
    /// <summary>
    /// Manages system activity queue
    /// </summary>
    public class ActivityQueue : CmsBusinessObject, IActivityQueue
    {
        //private data members
        private ActivityDal _dalInstance;

        //constructors
        public ActivityQueue() { }
        public ActivityQueue(EkRequestInformation requestInformation) : base(requestInformation) { }

        private ActivityDal ActivityDal
        {
            get
            {
                // The DAL is created once and reused. With the parameterless constructor,
                // RequestInformation must be set before the first Queue or Dequeue call, or this
                // throws.
                if (_dalInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _dalInstance = new ActivityDal(RequestInformation);
                }
                return _dalInstance;
            }
        }

        #region ICmsQueue<ActivityData> Members

        public void Queue(ActivityData item)
        {
            ActivityDal.Publish(item);
        }

        public ActivityData Dequeue()
        {
            return ActivityDal.GetNextMessage();
        }

        #endregion
    }
}
