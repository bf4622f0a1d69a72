using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Activity;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Queue and Dequeue go straight to the queue service with no logging, so exceptions reach the
    /// caller unlogged.
    /// </summary>
    public class ActivityQueueManager : CmsApi<ActivityQueueManager>
    {
        private Jallavik.Cms.Activity.IActivityQueue _IActivityQueue;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityQueueManager"/> class.
        /// </summary>
        public ActivityQueueManager() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityQueueManager"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityQueueManager(ApiAccessMode mode)
            : base(mode)
        { }

        #region Activity Queue Service

        /// <summary>
        /// Gets an instance of the Activity Queue Service.
        /// </summary>
        private Jallavik.Cms.Activity.IActivityQueue GetActivityQueueInstance
        {
            get
            {
                // Created lazily once per manager from its request information.
                if (_IActivityQueue == null)
                {
                    _IActivityQueue = ObjectFactory.GetActivityQueue(this.RequestInformation);
                }
                return _IActivityQueue;
            }
        }

        #endregion

        #region Public API

        /// <summary>
        /// Queue adds the specified item to the activity queue.
        /// </summary>
        /// <param name="item">Item to be added to queue.</param>
        public void Queue(Jallavik.Cms.Activity.ActivityData item)
        {
            this.GetActivityQueueInstance.Queue(item);
        }

        /// <summary>
        /// Dequeue removes and returns the item at the beginning 
        /// of the active activity queue.
        /// </summary>
        /// <returns> 
        /// Active activity queue item or null if queue is empty.
        /// </returns>
        public Jallavik.Cms.Activity.ActivityData Dequeue()
        {
            // Per the service contract in the summary, null means the queue is empty.
            return this.GetActivityQueueInstance.Dequeue();
        }

        #endregion
    }
}
